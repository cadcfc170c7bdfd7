' Defines a corridor subassembly that places one point at a named marked point, measured across
' the baseline alignment, and can join it to the origin with a thin closed shape. Input parameters
' choose the marked point, the extra link codes and whether the links are drawn. Output parameters
' publish the begin and end offset and elevation and the link slope. At draw time the class reads
' the inputs and skips geometry in layout mode. Otherwise it finds the origin and the marked point
' in plan on the alignment, turns the plan distance into an offset with the law of cosines, then
' adds points, the optional shape and the output values.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports ElsaNo

Public Class RalroVel2
    Inherits SATemplate

    Const MarkedPointNameDefault As String = ""
    Const LinkCodesDefault As String = "Top,Datum"
    ''' <summary>
    ''' The default of 0 matches the "False" enum entry, so the links and shape are drawn unless the
    ''' user changes it.
    ''' </summary>
    Const OmitLink As Integer = 0

    ''' <summary>
    ''' Vertical gap between the top link and the bottom of the closed shape; points 2 and 3 sit
    ''' this far below point 1's elevation.
    ''' </summary>
    Private Const linkDepthDefault As Double = 0.001 'change 1:1000

    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        ' The base call runs first, so the template's own parameters are registered before these.
        MyBase.GetInputParametersImplement(corridorState)

        Dim strParamSet As ParamStringCollection
        Dim longParamSet As ParamLongCollection
        Dim param As IParam
        Dim paramLong As ParamLong

        strParamSet = corridorState.ParamsString
        longParamSet = corridorState.ParamsLong

        param = strParamSet.Add("MarkedPointName", MarkedPointNameDefault)
        param.DisplayName = "12105"
        param.Description = "12106"

        param = strParamSet.Add("LinkCodes", LinkCodesDefault)
        param.DisplayName = "12107"
        param.Description = "12108"

        paramLong = longParamSet.Add("OmitLink", OmitLink)
        paramLong.DisplayName = "12109"
        paramLong.Description = "12110"
        ' DrawImplement draws links only for 0; any other value, including 1 for True, omits them.
        paramLong.AddEnumData("True", "12111", 1)
        paramLong.AddEnumData("False", "12112", 0)

    End Sub

    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        ' Each output starts at zero; DrawImplement adds it again with the computed value.
        MyBase.GetOutputParametersImplement(corridorState)

        Dim param As IParam
        Dim doubleParamSet As ParamDoubleCollection

        doubleParamSet = corridorState.ParamsDouble

        ' Begin Point
        param = doubleParamSet.Add("Begin Offset", 0.0)
        param.DisplayName = "12180" 'Begin Offset
        If Not param Is Nothing Then param.Access = ParamAccessType.Output
        param = doubleParamSet.Add("Begin Elevation", 0.0)
        param.DisplayName = "12181" 'Begin Elevation
        If Not param Is Nothing Then param.Access = ParamAccessType.Output

        'End Point
        param = doubleParamSet.Add("End Offset", 0.0)
        param.DisplayName = "12182" 'End Offset
        If Not param Is Nothing Then param.Access = ParamAccessType.Output
        param = doubleParamSet.Add("End Elevation", 0.0)
        param.DisplayName = "12183" 'End Elevation
        If Not param Is Nothing Then param.Access = ParamAccessType.Output

        'Link Slope
        param = doubleParamSet.Add("Link Slope", 0.0)
        param.DisplayName = "12381" 'Link Slope
        If Not param Is Nothing Then param.Access = ParamAccessType.Output

    End Sub

    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        Dim alignment As Alignment
        Dim alignmentId As ObjectId
        Dim centerlineOrigin As PointInMem
        Dim lA As Double
        Dim lB As Double
        Dim lC As Double
        Dim lOffsetX As Double
        Dim lElev As Double
        Dim latticeZ As Double
        Dim markedPointStation As Double
        Dim markedPointOffset As Double
        Dim points() As Point
        Dim links() As Link
        Dim coordsPoint(2) As Point2d
        Dim markedPoint As ParamPoint
        Dim latticeZ2 As Double
        Dim ProfileDoubleParams As ParamDoubleCollection
        Dim ProfileLongParams As ParamLongCollection
        Dim ProfileStrParams As ParamStringCollection
        Dim pts As PointCollection
        Dim linkSet As LinkCollection
        Dim shape As Autodesk.Civil.DatabaseServices.Shape
        Dim param As IParam
        Dim shapes As ShapeCollection
        Dim CodeArray() As String
        Dim markedPointName As String
        Dim linkCodes As String
        Dim omit As Long

        ' Each read below falls back to its default if the lookup throws; omit then keeps its
        ' initial zero, which draws the links.
        ProfileStrParams = corridorState.ParamsString
        ProfileDoubleParams = corridorState.ParamsDouble
        ProfileLongParams = corridorState.ParamsLong

        Try
            markedPointName = ProfileStrParams.Value("MarkedPointName")
        Catch
            markedPointName = MarkedPointNameDefault
        End Try
        ' The name is passed to GetMarkedPoint in upper case.
        markedPointName = UCase(markedPointName)

        Try
            linkCodes = ProfileStrParams.Value("LinkCodes")
        Catch
            linkCodes = LinkCodesDefault
        End Try

        Try
            omit = ProfileLongParams.Value("OmitLink")
        Catch
            omit = omit
        End Try

        ' In layout mode, the display switches to the assembly line and a warning is recorded, and
        ' the method exits before the alignment or marked point is read.
        If corridorState.Mode = CorridorMode.Layout Then
            corridorState.LayoutModeDisplayType = Autodesk.Civil.Runtime.CorridorLayoutModeDisplay.AssemblyLine
            corridorState.RecordError(CorridorError.StringParameterException, _
                                      CorridorErrorLevel.Warning, _
                                      "", "", False)
            Exit Sub
        End If

        centerlineOrigin = New PointInMem

        ' Fills alignmentId and centerlineOrigin (station, offset, elevation), which every later
        ' step uses.
        ElsaNo.FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, alignmentId, centerlineOrigin)
        ReDim points(3)
        ReDim links(3)

        pts = corridorState.Points
        linkSet = corridorState.Links
        shapes = corridorState.Shapes

        CodeArray = Split(linkCodes, ",")

        ' Point 0 is the subassembly origin; later offsets and elevations are relative to it.
        points(0) = pts.Add(0.0, 0.0, "")

        ' If the marked point cannot be found, NoSuchPoint is recorded and drawing stops with only
        ' point 0 added.
        Try
            markedPoint = FDOTSAUtilities.GetMarkedPoint(markedPointName, corridorState) 'create a mpp object by giving name of molded point
        Catch
            FDOTSAUtilities.RecordError(corridorState, CorridorError.NoSuchPoint, markedPointName, "RalroVel2")
            Exit Sub
        End Try

        Dim tr As Autodesk.AutoCAD.DatabaseServices.TransactionManager
        tr = HostApplicationServices.WorkingDatabase.TransactionManager
        alignment = tr.GetObject(alignmentId, OpenMode.ForRead)

        Dim centerlineOriginX As Double
        Dim centerlineOriginY As Double

        Dim t1x As Double
        Dim t1y As Double

        ' Two plan points at the origin station, one on the alignment and one 0.1 off it, give the
        ' direction across the road.
        alignment.PointLocation(centerlineOrigin.Station, 0.0, centerlineOriginX, centerlineOriginY)
        alignment.PointLocation(centerlineOrigin.Station, 0.1, t1x, t1y)

        coordsPoint(0) = New Point2d(centerlineOriginX, centerlineOriginY)

        markedPointStation = markedPoint.Station
        markedPointOffset = markedPoint.Offset

        Dim markedPointX As Double
        Dim markedPointY As Double
        ' The marked point is placed in plan from its own station and offset, which may differ
        ' from the origin station.
        alignment.PointLocation(markedPointStation, markedPointOffset, markedPointX, markedPointY)

        coordsPoint(1) = New Point2d(t1x, t1y)
        coordsPoint(2) = New Point2d(markedPointX, markedPointY)

        'A is movment vector
        'B is NEW slope of mainline
        'C is normal to slope
        lA = coordsPoint(0).GetDistanceTo(coordsPoint(1)) 'this line always at 90degreen from mainline
        ' coordsPoint(2) holds the marked point's plan coordinates.
        lB = coordsPoint(0).GetDistanceTo(coordsPoint(2)) 'this line changes direction from centerline of roadway to the mpp point
        ' Triangle sides: lA is the 0.1 step across, lB runs from origin to marked point, lC
        ' closes it. The law of cosines below gives the cosine of the angle between lA and lB; for
        ' a marked point 10 straight across, lC = 9.9 and the cosine is
        ' (0.01+100−98.01)/(2·0.1·10) = 1.
        lC = coordsPoint(1).GetDistanceTo(coordsPoint(2))

        'cos law, to calculate 90degrer angle of A and B
        latticeZ2 = (lA * lA + lB * lB - lC * lC) /
            (2.0 * lA * lB)

        ' StationOffset writes the marked point's station into lOffsetX and its offset into lElev.
        ' Only lElev's sign is used, to pick the side; lOffsetX is overwritten just below.
        alignment.StationOffset(markedPointX, markedPointY, lOffsetX, lElev)

        If lElev > 0.0 Then
            ' The magnitude is lB divided by the cosine, so lB 10 with cosine 0.8 places the point
            ' 12.5 out. It is positive when the marked point's offset is positive.
            lOffsetX = System.Math.Abs(lB / latticeZ2)
        Else
            lOffsetX = -System.Math.Abs(lB / latticeZ2)
        End If

        ' The elevation is taken directly from the marked point, not from the plan geometry.
        latticeZ = markedPoint.Elevation

        ' Subtracting the origin's offset and elevation makes point 1 relative to point 0.
        points(1) = pts.Add(lOffsetX - centerlineOrigin.Offset, _
                            latticeZ - centerlineOrigin.Elevation, _
                             "")
        'PELTELIN MOD BEGIN

        If omit = 0 Then
            ' Points 2 and 3 are linkDepthDefault below point 1, at the offsets of points 1 and 0.
            ' The shape's bottom is therefore level, and its closing side is vertical at the
            ' origin.
            points(2) = pts.Add(points(1).Offset, points(1).Elevation - linkDepthDefault, String.Empty)
            points(3) = pts.Add(points(0).Offset, points(1).Elevation - linkDepthDefault, String.Empty)

            ' Only link 0 carries codes: the user's codes followed by Top and Datum, passed
            ' through FormatCodes with a comma separator.
            links(0) = linkSet.Add(points(0), points(1), FDOTSAUtilities.FormatCodes(String.Concat(linkCodes, ",Top,Datum"), ","))
            links(1) = linkSet.Add(points(1), points(2), String.Empty)
            links(2) = linkSet.Add(points(2), points(3), String.Empty)
            links(3) = linkSet.Add(points(3), points(0), String.Empty)

            ' The four links form the loop 0→1→2→3→0 from which the shape is built.
            shape = shapes.Add(links, String.Empty) 'PELTELIN MOD
        End If

        'PELTELIN MOD END

        Dim dSlope As Double = (points(1).Elevation - points(0).Elevation) / System.Math.Abs(points(1).Offset - points(0).Offset)

        'populate labels
        param = ProfileDoubleParams.Add("Begin Offset", centerlineOrigin.Offset)
        ' The Link Slope output is rise over the absolute run from point 0 to point 1, so its sign
        ' follows elevation only. A point 12.5 to the left and 0.25 higher gives 0.02. Begin
        ' values are the origin's own offset and elevation, while End values are point 1's
        ' origin-relative ones.
        If Not param Is Nothing Then
            param.DisplayName = "12180" 'Begin Offset
            param.Access = ParamAccessType.Output
        End If

        param = ProfileDoubleParams.Add("Begin Elevation", centerlineOrigin.Elevation)
        If Not param Is Nothing Then
            param.DisplayName = "12181" 'Begin Elevation
            param.Access = ParamAccessType.Output
        End If

        'End Point
        param = ProfileDoubleParams.Add("End Offset", points(1).Offset)
        If Not param Is Nothing Then
            param.DisplayName = "12182" 'End Offset
            param.Access = ParamAccessType.Output
        End If

        param = ProfileDoubleParams.Add("End Elevation", points(1).Elevation)
        If Not param Is Nothing Then
            param.DisplayName = "12183" 'End Elevation
            param.Access = ParamAccessType.Output
        End If

        'Link Slope
        param = ProfileDoubleParams.Add("Link Slope", dSlope)
        If Not param Is Nothing Then
            param.DisplayName = "12381" 'Link Slope
            param.Access = ParamAccessType.Output
        End If
    End Sub

End Class
