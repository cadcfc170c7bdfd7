' Builds a Civil 3D subassembly that draws a closed ditch section with a lining of constant
' thickness: a face dropping from the rim, a flat bottom and a second face rising back to the rim,
' each bounded by a parallel line one thickness away. GetInputParametersImplement registers named
' side, slope-index, size and code parameters with defaults. DrawImplement reads them back by the
' same names and falls back to the constants when a read throws. It then converts the slope
' indexes into rise-over-run values and adds eight points, eight links joining them in a ring, and
' one shape from those links. On sloped faces the lining corners come from AutoCAD Polyline
' offsets and intersections in a plane where X is the corridor offset and Y the elevation. The
' Insertion parameter chooses which rim sits at the origin and reverses the point order.
Imports System.Math

Imports Autodesk.Civil
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports ElsaNo
Imports ElsaNo.FDOTSAUtilities

'''<summary>
''' Class containing all of the assembly logic.
''' Must inherit from the Autodesk.Civil.Runtime.SATemplate class
''' </summary>
Public Class RaldaNix
    Inherits SATemplate

#Region "Declarations"

    'This is the declaration section. This region holds constants and variables
    'that are defined once per instance of the sub-assembly. If the declaration
    'specifies a constant with a specific value then that value is used from that
    'point forward.

    'Dimension (codes, layers, names, etc.) constants
    Private Const Side = 0
    ''' <summary>
    ''' Zero selects the angle-cut end cap in DrawImplement, where the lining's bottom end is the
    ''' end vertex of an offset slope line; any other value drops a vertical line from the rim point
    ''' instead.
    ''' </summary>
    Private Const VerticalCaps = 0
    ''' <summary>
    ''' Serves both as the registered default and as the value DrawImplement tests to choose a
    ''' vertical first face; no Select case matches 0, and the vertical path never reads backSLin.
    ''' </summary>
    Private Const WallSlopeIndexDefault = 0
    ''' <summary>
    ''' Index 1 maps to a slope value of 1 in DrawImplement, i.e. one unit of rise per unit of run.
    ''' </summary>
    Private Const BackSlopeIndexDefault = 1

    'Default variable constants
    '(in imperial units or dimensionless)
    Private Const BackSlopeDefault = 0.6667
    ''' <summary>
    ''' Read only when WallSlopeIndex is 7, where the typed value replaces the table value as
    ''' backSLin.
    ''' </summary>
    Private Const WallSlopeDefault = 0.66667
    ''' <summary>
    ''' Sizes go through ParamsDouble and are used as drawing-unit distances: bottom width, depth
    ''' from rim to flowline, and lining thickness.
    ''' </summary>
    Private Const DitchBottomWidthDefault = 1.5
    Private Const PavementDitchHeightDefault = 0.5
    Private Const PavementThicknessDefault = 0.33
    ''' <summary>
    ''' Also the value DrawImplement compares Insertion against, so it decides which of the two
    ''' point orders counts as the default layout.
    ''' </summary>
    Private Const InsertionDefault As Long = 0

    'Define the default point and link codes:
    Private PointCodeDefault As String = CodesSpecific.Codes.Ditch.Code
    ''' <summary>
    ''' Given to the connecting links: the steep or vertical faces and the end caps that close the
    ''' ring.
    ''' </summary>
    Private linkCodeDefault As String = CodesSpecific.Codes.Ditch.Code
    ' Note: top and side should be pavement only by definition but added datum in case a wall hangs off pavement edge
    Private LinkCodeTopDefault As String = CodesSpecific.Codes.Top.Code + "," + CodesSpecific.Codes.DitchTop.Code + "," + CodesSpecific.Codes.Ditch.Code
    ''' <summary>
    ''' Appended after any user slope codes, so slope links always carry it.
    ''' </summary>
    Private LinkCodeSlopeDefault As String = CodesSpecific.Codes.DitchTop.Code
    ''' <summary>
    ''' Unlike the top and slope codes, a user value for LinkCodeBottom replaces this list instead
    ''' of being prefixed to it.
    ''' </summary>
    Private LinkCodeBottomDefault As String = CodesSpecific.Codes.DitchBottom.Code + "," + CodesSpecific.Codes.Datum.Code
    ''' <summary>
    ''' The ditch-in and ditch-out codes mark the two rim points at offset 0 and at the far side;
    ''' Insertion swaps which one sits at the origin.
    ''' </summary>
    Private DitchInPointCodeDefault As String = CodesSpecific.Codes.DitchIn.Code
    Private DitchOutPointCodeDefault As String = CodesSpecific.Codes.DitchOut.Code

    '  '
    ' Update on 5/9/2012 to fix channel topology
    '  '
    Private FlowLineInPointCodeDefault As String = CodesSpecific.Codes.FlowlineDitch.Code
    ''' <summary>
    ''' Both flowline defaults are the same code, so the two bottom corners share it unless the user
    ''' supplies different ones.
    ''' </summary>
    Private FlowLineOutPointCodeDefault As String = CodesSpecific.Codes.FlowlineDitch.Code
    Private ShapeCodeDefault As String = CodesSpecific.Codes.Ditch.Code


#End Region

#Region "Overrides"

    ''' ------------------------------------------------------------------------------
    ''' <summary>Called by Civil 3D when the corridor is built.</summary>
    ''' ------------------------------------------------------------------------------
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        ' The names added below are the exact keys DrawImplement reads; renaming one here without
        ' the matching read makes the Draw section silently use its fallback.
        MyBase.GetInputParametersImplement(corridorState)
        '''******************************************************************************'
        '''                 Input Parameter Declaration Section                          '
        '''******************************************************************************'

        'This is the input parameter definition area, it is called multiple times so this
        'physical location should contain only parameter declarations

        '--------------------------------------------------------------------------------------
        ' Create aliases for the available parameter collections in corridorState
        '
        '      Parameter sets used here are as follows
        '      ParamsDouble   - Doubles and distances returned in drawing units
        '      ParamsLong     - Long integers and integer number values
        '      ParamsString   - Strings and combo box entries
        '--------------------------------------------------------------------------------------
        Dim paramLCollection As ParamLongCollection = corridorState.ParamsLong
        Dim paramCollection As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramSCollection As ParamStringCollection = corridorState.ParamsString

        ' Integer settings: Side 0 gives a sign of +1 and any other value -1; the two slope
        ' indexes take 0 for vertical, 1–6 for table slopes and 7 for the typed slope.
        paramLCollection.Add("Side", Side)
        paramLCollection.Add("VerticalCaps", VerticalCaps)
        paramLCollection.Add("Insertion", InsertionDefault)
        paramLCollection.Add("BackSlopeIndex", BackSlopeIndexDefault)
        paramLCollection.Add("WallSlopeIndex", WallSlopeIndexDefault)
        ' Distances and the two typed slopes go into ParamsDouble; the typed slopes matter only
        ' when their index is 7.
        paramCollection.Add("DitchBottomWidth", DitchBottomWidthDefault)
        paramCollection.Add("PavementDitchHeight", PavementDitchHeightDefault)
        paramCollection.Add("PavementThickness", PavementThicknessDefault)
        paramCollection.Add("BackSlope", BackSlopeDefault)
        paramCollection.Add("WallSlope", WallSlopeDefault)
        ' Code strings are comma-separated lists that DrawImplement joins with the defaults before
        ' passing them to FormatCodes.
        paramSCollection.Add("LinkCodeTop", LinkCodeTopDefault)
        paramSCollection.Add("LinkCodeSlope", LinkCodeSlopeDefault)
        paramSCollection.Add("LinkCodeBottom", LinkCodeBottomDefault)
        paramSCollection.Add("DitchInPointCode", DitchInPointCodeDefault)
        paramSCollection.Add("FlowlineInPointCode", FlowLineInPointCodeDefault)
        paramSCollection.Add("FlowLineOutPointCode", FlowLineOutPointCodeDefault)
        paramSCollection.Add("DitchOutPointCode", DitchOutPointCodeDefault)

    End Sub

    ''' ------------------------------------------------------------------------------
    ''' <summary>Called by Civil 3D when the corridor is built.</summary>
    ''' ------------------------------------------------------------------------------
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        '''******************************************************************************'
        '''                    Output Parameter Declaration Section                      '
        '''******************************************************************************'

        'This is the area where any required assembly output parameters are defined.
        'This subassembly has no output parameters.

    End Sub

    ''' ------------------------------------------------------------------------------
    ''' <summary>Called by Civil 3D when the corridor is built.</summary>
    ''' ------------------------------------------------------------------------------
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        ' Reads every parameter, then builds points, links and the shape in that order, because
        ' links need the point objects and the shape needs the link array.
        Dim paramCollection As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramLCollection As ParamLongCollection = corridorState.ParamsLong
        Dim paramSCollection As ParamStringCollection = corridorState.ParamsString

        '''******************************************************************************'
        '''                          Draw Section                                        '
        '''******************************************************************************'
        'This region is where the actual Civil3D objects are created.

        'Get out the initial input parameters
        '-----------------------------------------------------------------------------
        ' The input parameters declared in the GetInputParametersImplement function
        '  are extracted and used here, falling back to the defaults when missing.
        '-----------------------------------------------------------------------------
        Dim sideValue As Integer = 0
        Dim insertion As Integer = 0
        Dim verticalCapsValue As Integer = 0
        Dim backslopeIndex As Integer = 0
        Dim wallSlopeIndex As Integer = 0
        Dim pavementHeight As Double
        Dim pavementThick As Double
        Dim ditchbottomW As Double
        Dim backSL As Double
        Dim wallSL As Double

        Dim oLinks As LinkCollection
        Dim oPoints As PointCollection
        Dim oShapes As ShapeCollection

        oPoints = corridorState.Points
        oLinks = corridorState.Links
        oShapes = corridorState.Shapes

        ' Each read sits in its own Try so that a missing or unreadable parameter falls back to
        ' the default and does not stop the rest of the draw.
        Try
            sideValue = paramLCollection.Value("Side")
        Catch ex As Exception
            sideValue = 0
        End Try

        Dim sign As Integer
        ' Every horizontal step below is multiplied by sign, so one set of formulas draws both
        ' sides; e.g. a thickness of 0.33 puts iPts(1) at offset +0.33 for Side 0 and -0.33
        ' otherwise.
        If sideValue = 0 Then
            ' LT side
            sign = 1
        Else
            ' RT side
            sign = -1
        End If

        Try
            insertion = paramLCollection.Value("Insertion")
        Catch ex As Exception
            insertion = 0
        End Try

        Try
            verticalCapsValue = paramLCollection.Value("VerticalCaps")
        Catch ex As Exception
            verticalCapsValue = 0
        End Try

        Try
            backslopeIndex = paramLCollection.Value("BackSlopeIndex")
        Catch ex As Exception
            ' The fallback of 1 matches BackSlopeIndexDefault, giving a slope value of 1.
            backslopeIndex = 1
        End Try

        Try
            wallSlopeIndex = paramLCollection.Value("WallSlopeIndex")
        Catch ex As Exception
            wallSlopeIndex = 0
        End Try

        'Convert input back and wall slope index into slope values
        Dim backSLin As Double = 1
        ' WallSlopeIndex fills backSLin, the rise-over-run of the face that meets iPts(0) in the
        ' default layout; indexes 0 and 7 match no case and keep 1 for now.
        Select Case wallSlopeIndex
            Case 1
                backSLin = 1
            Case 2
                backSLin = 0.5
            Case 3
                backSLin = 1 / 3
            Case 4
                backSLin = 0.25
            Case 5
                backSLin = 0.2
            Case 6
                backSLin = 1 / 6
        End Select

        Dim wallSLin As Double = 1 / 3
        ' BackSlopeIndex fills wallSLin for the opposite face; there is no Case 3, so indexes 0, 3
        ' and 7 keep the initial 1/3 here.
        Select Case backslopeIndex
            Case 1
                wallSLin = 1
            Case 2
                wallSLin = 0.5
            Case 4
                wallSLin = 0.25
            Case 5
                wallSLin = 0.2
            Case 6
                wallSLin = 1 / 6
        End Select

        Try
            wallSL = paramCollection.Value("WallSlope")
        Catch ex As Exception
            wallSL = WallSlopeDefault
        End Try

        ' Index 7 replaces the table value with the typed WallSlope; with its default of 0.66667,
        ' a 0.5 drop needs a run of 0.5 / 0.66667 ≈ 0.75.
        If wallSlopeIndex = 7 Then
            backSLin = wallSL
        End If

        Try
            backSL = paramCollection.Value("BackSlope")
        Catch ex As Exception
            backSL = BackSlopeDefault
        End Try

        ' Index 7 likewise takes the typed BackSlope, 0.6667 by default, as wallSLin.
        If backslopeIndex = 7 Then
            wallSLin = backSL
        End If

        'Convert input distance into proper dimension
        Try
            ditchbottomW = paramCollection.Value("DitchBottomWidth")
        Catch ex As Exception
            ditchbottomW = DitchBottomWidthDefault
        End Try

        Try
            pavementHeight = paramCollection.Value("PavementDitchHeight")
        Catch ex As Exception
            pavementHeight = PavementDitchHeightDefault
        End Try

        Try
            pavementThick = paramCollection.Value("PavementThickness")
        Catch ex As Exception
            pavementThick = PavementThicknessDefault
        End Try

        Dim linkCodeBottom As String
        Try
            linkCodeBottom = paramSCollection.Value("LinkCodeBottom")
        Catch ex As Exception
            linkCodeBottom = LinkCodeBottomDefault
        End Try

        Dim linkCodeTop As String
        Try
            ' The user's top codes come first and the defaults are always appended; if the read
            ' fails, only the defaults are used.
            linkCodeTop = paramSCollection.Value("LinkCodeTop") + "," + LinkCodeTopDefault
        Catch ex As Exception
            linkCodeTop = LinkCodeTopDefault
        End Try

        Dim linkCodeSlope As String
        Try
            ' Slope links get the full top list, then the user's slope codes, then the slope
            ' default, so every top code also lands on the slope links.
            linkCodeSlope = linkCodeTop + "," + paramSCollection.Value("LinkCodeSlope") + "," + LinkCodeSlopeDefault
        Catch ex As Exception
            linkCodeSlope = linkCodeTop + "," + LinkCodeSlopeDefault
        End Try

        Dim ditchInPointCode As String
        Try
            ditchInPointCode = paramSCollection.Value("DitchInPointCode")
        Catch ex As Exception
            ditchInPointCode = DitchInPointCodeDefault
        End Try

        Dim ditchOutPointCode As String
        Try
            ditchOutPointCode = paramSCollection.Value("DitchOutPointCode")
        Catch ex As Exception
            ditchOutPointCode = DitchOutPointCodeDefault
        End Try

        Dim flowlineInPointCode As String
        Try
            flowlineInPointCode = paramSCollection.Value("FlowlineInPointCode")
        Catch ex As Exception
            flowlineInPointCode = FlowLineInPointCodeDefault
        End Try

        Dim flowLineOutPointCode As String
        Try
            flowLineOutPointCode = paramSCollection.Value("FlowLineOutPointCode")
        Catch ex As Exception
            flowLineOutPointCode = FlowLineOutPointCodeDefault
        End Try

        '------------------------------------------------------------------------------------------------------------
        ' Draw objects using the corridorState.
        '
        ' Points are added to the point collection first, then links between two points,
        '  then the shape that is built from the links.
        '------------------------------------------------------------------------------------------------------------

        Dim iPts(7) As Point
        ' Index order is the ring order: link i runs from iPts(i) to iPts(i+1), and link 7 closes
        ' back to iPts(0).
        Dim iLinks(7) As Link

        ' Default layout: the rim at the origin carries the ditch-in code, and points go across
        ' the ditch toward the ditch-out rim before returning along the underside.
        If insertion = InsertionDefault Then
            iPts(0) = oPoints.Add(0, 0, FDOTSAUtilities.FormatCodes(ditchInPointCode + "," + PointCodeDefault, ","))
            If wallSlopeIndex = WallSlopeIndexDefault Then 'vertical wall
                ' With the default sizes and sign +1: iPts(1) = (0.33, 0), iPts(2) = (0.33, -0.5)
                ' and iPts(7) = (0, -0.83), so the lining is a vertical band 0.33 wide.
                iPts(1) = oPoints.Add(iPts(0).Offset + pavementThick * sign, iPts(0).Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
                iPts(2) = oPoints.Add(iPts(1).Offset, iPts(1).Elevation - pavementHeight, FDOTSAUtilities.FormatCodes(flowlineInPointCode + "," + PointCodeDefault, ","))
                iPts(7) = oPoints.Add(iPts(0).Offset, iPts(0).Elevation - pavementHeight - pavementThick, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
            Else
                ' The outer face runs from the origin down to the underside elevation -(height +
                ' thickness); with backSLin 0.5 and defaults, the run is 0.83 / 0.5 = 1.66, so
                ' iPts(7) = (1.66, -0.83).
                iPts(7) = oPoints.Add(iPts(0).Offset + ((pavementHeight + pavementThick) / backSLin) * sign, iPts(0).Elevation - pavementHeight - pavementThick, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))

                Dim pt01 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(0))
                Dim pt02 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(7))
                Dim iPolyline1 As New Polyline()

                iPolyline1.AddVertexAt(0, pt01, 0.0, 0.0, 0.0)
                iPolyline1.AddVertexAt(1, pt02, 0.0, 0.0, 0.0)

                Dim iOCollection As DBObjectCollection
                ' Offsetting the outer face line by one thickness gives the parallel inner face;
                ' the distance is multiplied by sign so it lands on the same relative side for
                ' both Sides.
                iOCollection = iPolyline1.GetOffsetCurves(-pavementThick * sign)

                Dim iPGutter As Polyline = CType(iOCollection(0), Polyline)

                Dim Point01B As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(0))

                ' The 100-unit length only sets a horizontal direction, since the intersection
                ' below extends both lines.
                Dim Point02B As New Point2d(x:=Point01B.X + 100, y:=Point01B.Y)

                Dim iPolyline2 As New Polyline()
                iPolyline2.AddVertexAt(0, pt01, 0.0, 0.0, 0.0)
                iPolyline2.AddVertexAt(1, Point02B, 0.0, 0.0, 0.0)

                Dim Point3dCollection5 As New Point3dCollection()
                ' ExtendBoth intersects the horizontal through the origin with the unbounded
                ' offset line, and element 0 is taken as iPts(1) at rim elevation; for a slope of
                ' 1 the horizontal gap between the two faces is 0.33·√2 ≈ 0.47.
                iPolyline2.IntersectWith(iPGutter, Intersect.ExtendBoth, Point3dCollection5, IntPtr.Zero, IntPtr.Zero)

                Dim pointInnerTop As Point2d = New Point2d(Point3dCollection5(0).X, Point3dCollection5(0).Y)

                Dim iCivilPoint1 As PointInMem = ConvertAutoCADPoint2dToCivil3dPoint(pointInnerTop)

                iPts(1) = oPoints.Add(iCivilPoint1.Offset, iCivilPoint1.Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
                ' Stepping pavementHeight / backSLin across for a drop of pavementHeight keeps
                ' iPts(2) on the same inner-face line as iPts(1).
                iPts(2) = oPoints.Add(iPts(1).Offset + pavementHeight / backSLin * sign, iPts(1).Elevation - pavementHeight, FDOTSAUtilities.FormatCodes(flowlineInPointCode + "," + PointCodeDefault, ","))
            End If

            ' The flowline corners are one bottom width apart at the same elevation; with the
            ' vertical defaults iPts(3) = (1.83, -0.5).
            iPts(3) = oPoints.Add(iPts(2).Offset + ditchbottomW * sign, iPts(2).Elevation, FDOTSAUtilities.FormatCodes(flowLineOutPointCode + "," + PointCodeDefault, ","))
            ' BackSlopeIndex 0 gives a vertical far face mirrored from the vertical first face;
            ' with defaults iPts(4) = (1.83, 0), iPts(5) = (2.16, 0) and iPts(6) = (2.16, -0.83).
            If backslopeIndex = 0 Then
                iPts(4) = oPoints.Add(iPts(3).Offset, iPts(0).Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
                iPts(5) = oPoints.Add(iPts(4).Offset + pavementThick * sign, iPts(4).Elevation, FDOTSAUtilities.FormatCodes(ditchOutPointCode + "," + PointCodeDefault, ","))
                iPts(6) = oPoints.Add(iPts(5).Offset, iPts(5).Elevation - pavementHeight - pavementThick, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
            Else

                ' The far rim point returns to the elevation of iPts(0), a run of pavementHeight /
                ' wallSLin beyond iPts(3); with wallSLin 1 and height 0.5 the run is 0.5.
                iPts(4) = oPoints.Add(iPts(3).Offset + ((pavementHeight) / wallSLin) * sign, iPts(0).Elevation, FDOTSAUtilities.FormatCodes(ditchOutPointCode + "," + PointCodeDefault, ","))

                Dim pt03 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(2))
                Dim pt04 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(3))
                Dim pt05 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(4))

                Dim iPolyline5 As New Polyline()

                iPolyline5.AddVertexAt(0, pt03, 0.0, 0.0, 0.0)
                iPolyline5.AddVertexAt(1, pt04, 0.0, 0.0, 0.0)

                Dim iOCollection1 As DBObjectCollection
                ' The bottom line and the far slope line are offset by the same signed distance
                ' and both run in the same direction along the ditch, so both offsets lie on the
                ' same side and meet at the lining's corner.
                iOCollection1 = iPolyline5.GetOffsetCurves(pavementThick * sign)

                Dim iPRWall As Polyline = CType(iOCollection1(0), Polyline)
                Dim iPptR1 As Point2d = iPRWall.GetPoint2dAt(0)
                Dim iPptR2 As Point2d = iPRWall.GetPoint2dAt(1)

                Dim iPolyline6 As New Polyline()
                iPolyline6.AddVertexAt(0, pt04, 0.0, 0.0, 0.0)
                iPolyline6.AddVertexAt(1, pt05, 0.0, 0.0, 0.0)

                Dim oCollection1 As DBObjectCollection
                oCollection1 = iPolyline6.GetOffsetCurves(pavementThick * sign)

                Dim iPBottom As Polyline = CType(oCollection1(0), Polyline)
                Dim iPptB1 As Point2d = iPBottom.GetPoint2dAt(0)
                Dim iPptB2 As Point2d = iPBottom.GetPoint2dAt(1)

                Dim pointCollection9 As New Point3dCollection()
                ' The extended offsets of the bottom and the far slope meet below iPts(3); element
                ' 0 becomes iPts(6).
                iPBottom.IntersectWith(iPRWall, Intersect.ExtendBoth, pointCollection9, IntPtr.Zero, IntPtr.Zero)

                If verticalCapsValue = 0 Then
                    ' Angle cut end cap, wide beyond pavement thickness
                    Dim iCivilPoint5 As PointInMem = ConvertAutoCADPoint2dToCivil3dPoint(iPptB2)
                    ' The end vertex of the offset slope line lies square to the slope from
                    ' iPts(4), which gives the angled cap.
                    iPts(5) = oPoints.Add(iCivilPoint5.Offset, iCivilPoint5.Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
                Else
                    ' Vertical end cap
                    Dim iPLineEnd1 As New Polyline()

                    iPLineEnd1.AddVertexAt(0, pt05, 0.0, 0.0, 0.0)

                    ' A point 100 below iPts(4) only fixes a vertical direction; ExtendBoth
                    ' supplies the rest of the length.
                    Dim Point05C As New Point2d(x:=pt05.X, y:=pt05.Y - 100)
                    iPLineEnd1.AddVertexAt(1, Point05C, 0.0, 0.0, 0.0)

                    Dim Point3dCollection6 As New Point3dCollection()
                    ' The vertical through iPts(4) meets the offset slope line directly below the
                    ' rim point, so the cap is plumb.
                    iPLineEnd1.IntersectWith(iPBottom, Intersect.ExtendBoth, Point3dCollection6, IntPtr.Zero, IntPtr.Zero)

                    Dim pointInner As Point2d = New Point2d(Point3dCollection6(0).X, Point3dCollection6(0).Y)
                    Dim iCivilPoint5 As PointInMem = ConvertAutoCADPoint2dToCivil3dPoint(pointInner)
                    iPts(5) = oPoints.Add(iCivilPoint5.Offset, iCivilPoint5.Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
                End If

                Dim pointOuter As New Point2d(pointCollection9(0).X, pointCollection9(0).Y)
                Dim iCivilPoint6 As PointInMem = ConvertAutoCADPoint2dToCivil3dPoint(pointOuter)
                iPts(6) = oPoints.Add(iCivilPoint6.Offset, iCivilPoint6.Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
            End If

            ' Top codes go on the rim-to-rim span and the ditch bottom, slope codes on the far
            ' face, and the ditch code on the connecting faces.
            iLinks(0) = oLinks.Add(iPts(0), iPts(1), FDOTSAUtilities.FormatCodes(linkCodeTop, ","))
            iLinks(1) = oLinks.Add(iPts(1), iPts(2), FDOTSAUtilities.FormatCodes(linkCodeDefault, ","))
            iLinks(2) = oLinks.Add(iPts(2), iPts(3), FDOTSAUtilities.FormatCodes(linkCodeTop, ","))
            iLinks(3) = oLinks.Add(iPts(3), iPts(4), FDOTSAUtilities.FormatCodes(linkCodeSlope, ","))
            iLinks(4) = oLinks.Add(iPts(4), iPts(5), FDOTSAUtilities.FormatCodes(linkCodeDefault, ","))
            ' A vertical far face ends with a ditch-coded cap, while the sloped case puts bottom
            ' codes on that underside segment.
            If backslopeIndex = 0 Then
                iLinks(5) = oLinks.Add(iPts(5), iPts(6), FDOTSAUtilities.FormatCodes(linkCodeDefault, ","))
            Else
                iLinks(5) = oLinks.Add(iPts(5), iPts(6), FDOTSAUtilities.FormatCodes(linkCodeBottom, ","))
            End If
            iLinks(6) = oLinks.Add(iPts(6), iPts(7), FDOTSAUtilities.FormatCodes(linkCodeBottom, ","))
            iLinks(7) = oLinks.Add(iPts(7), iPts(0), FDOTSAUtilities.FormatCodes(linkCodeDefault, ","))

        Else '------------------------------INSERTION

            ' Insertion layout starts at the ditch-out rim and draws the faces in reverse order,
            ' so the first face here uses wallSLin and the later one backSLin.
            iPts(0) = oPoints.Add(0, 0, FDOTSAUtilities.FormatCodes(ditchOutPointCode + "," + PointCodeDefault, ","))
            ' Subtracting a negative run adds pavementHeight / wallSLin; with wallSLin 1 and
            ' height 0.5, iPts(1) = (0.5, -0.5). This layout has no vertical case for
            ' BackSlopeIndex, so index 0 keeps 1/3 and gives a run of 1.5.
            iPts(1) = oPoints.Add(iPts(0).Offset - pavementHeight / (-wallSLin) * sign, iPts(0).Elevation - pavementHeight, FDOTSAUtilities.FormatCodes(flowLineOutPointCode + "," + PointCodeDefault, ","))
            iPts(2) = oPoints.Add(iPts(1).Offset + ditchbottomW * sign, iPts(1).Elevation, FDOTSAUtilities.FormatCodes(flowlineInPointCode + "," + PointCodeDefault, ","))
            If wallSlopeIndex = WallSlopeIndexDefault Then 'vertical wall
                ' With iPts(2) at (2.0, -0.5) and default sizes, this gives iPts(3) = (2.0, 0),
                ' iPts(4) = (2.33, 0) and iPts(5) = (2.33, -0.83).
                iPts(3) = oPoints.Add(iPts(2).Offset, iPts(0).Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
                iPts(4) = oPoints.Add(iPts(3).Offset + pavementThick * sign, iPts(3).Elevation, FDOTSAUtilities.FormatCodes(ditchInPointCode + "," + PointCodeDefault, ","))
                iPts(5) = oPoints.Add(iPts(4).Offset, iPts(4).Elevation - (pavementThick + pavementHeight), FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
            Else
                ' The sloped face rises from iPts(2) to the rim over a run of pavementHeight /
                ' backSLin.
                iPts(3) = oPoints.Add(iPts(2).Offset + ((pavementHeight) / backSLin) * sign, iPts(0).Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))

                Dim pt03 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(2))
                Dim pt04 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(3))

                Dim iPolyline7 As New Polyline()

                iPolyline7.AddVertexAt(0, pt04, 0.0, 0.0, 0.0)
                iPolyline7.AddVertexAt(1, pt03, 0.0, 0.0, 0.0)

                Dim iOCollection2 As DBObjectCollection
                ' The face line runs back from iPts(3) to iPts(2), and its offset gives the
                ' lining's outer face.
                iOCollection2 = iPolyline7.GetOffsetCurves(-pavementThick * sign)

                Dim iPGutter1 As Polyline = CType(iOCollection2(0), Polyline)

                Dim Point01B As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(0))
                Dim Point02B As New Point2d(x:=Point01B.X + 100, y:=Point01B.Y)

                Dim iPolyline8 As New Polyline()

                iPolyline8.AddVertexAt(0, Point01B, 0.0, 0.0, 0.0)
                ' Both ends sit at elevation 0, so this is the rim line the offset face is
                ' intersected with.
                iPolyline8.AddVertexAt(1, pt04, 0.0, 0.0, 0.0)

                Dim Point3dCollection7 As New Point3dCollection()
                iPGutter1.IntersectWith(iPolyline8, Intersect.ExtendBoth, Point3dCollection7, IntPtr.Zero, IntPtr.Zero)

                Dim pointInnerTop1 As Point2d = New Point2d(Point3dCollection7(0).X, Point3dCollection7(0).Y)

                Dim iCivilPoint3 As PointInMem = ConvertAutoCADPoint2dToCivil3dPoint(pointInnerTop1)
                iPts(4) = oPoints.Add(iCivilPoint3.Offset, iCivilPoint3.Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault + "," + ditchInPointCode, ","))
                ' From the rim, the outer face steps back toward the ditch by (height + thickness)
                ' / backSLin while dropping to the underside elevation.
                iPts(5) = oPoints.Add(iPts(4).Offset - (pavementHeight + pavementThick) / backSLin * sign, iPts(4).Elevation - (pavementHeight + pavementThick), FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
            End If

            Dim iPt01 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(0))
            Dim iPt02 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(1))
            Dim iPt03 As Point2d = ConvertCivil3dPointToAutoCADPoint2d(iPts(2))

            Dim iPolyline9 As New Polyline()

            iPolyline9.AddVertexAt(0, iPt03, 0.0, 0.0, 0.0)
            iPolyline9.AddVertexAt(1, iPt02, 0.0, 0.0, 0.0)

            Dim iOCollection3 As DBObjectCollection
            ' This bottom line runs from iPts(2) back to iPts(1), the reverse of the default
            ' layout, and the offset distance is negated to match.
            iOCollection3 = iPolyline9.GetOffsetCurves(-pavementThick * sign)

            Dim iPGutter2 As Polyline = CType(iOCollection3(0), Polyline)

            Dim Polyline11 As New Polyline()
            Polyline11.AddVertexAt(0, iPt02, 0.0, 0.0, 0.0)
            Polyline11.AddVertexAt(1, iPt01, 0.0, 0.0, 0.0)

            Dim OffsetCurves11 As DBObjectCollection
            ' The slope line iPts(1)→iPts(0) continues the same direction of travel, so the same
            ' signed distance puts its offset on the same side as the bottom offset.
            OffsetCurves11 = Polyline11.GetOffsetCurves(-pavementThick * sign)

            Dim Gutter As Polyline = CType(OffsetCurves11(0), Polyline)
            Dim ptG1 As Point2d = Gutter.GetPoint2dAt(0)
            Dim ptG2 As Point2d = Gutter.GetPoint2dAt(1)

            Dim Point3dCollection8 As New Point3dCollection()
            ' The two extended offsets meet below iPts(1); element 0 becomes iPts(6).
            Gutter.IntersectWith(iPGutter2, Intersect.ExtendBoth, Point3dCollection8, IntPtr.Zero, IntPtr.Zero)

            Dim pointOuterBottom As New Point2d(Point3dCollection8(0).X, Point3dCollection8(0).Y)
            Dim iCivilPoint5 As PointInMem = ConvertAutoCADPoint2dToCivil3dPoint(pointOuterBottom)
            iPts(6) = oPoints.Add(iCivilPoint5.Offset, iCivilPoint5.Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))

            ' The caps work as in the default layout: the end vertex of the offset slope line, or
            ' the point on it directly below iPts(0).
            If verticalCapsValue = 0 Then
                ' Angle cut end cap, wide beyond pavement thickness
                Dim iCivilPoint6 As PointInMem = ConvertAutoCADPoint2dToCivil3dPoint(ptG2)
                iPts(7) = oPoints.Add(iCivilPoint6.Offset, iCivilPoint6.Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
            Else
                ' Vertical end cap
                Dim iPLineEnd1 As New Polyline()
                iPLineEnd1.AddVertexAt(0, iPt01, 0.0, 0.0, 0.0)
                Dim iPt08 As New Point2d(x:=iPt01.X, y:=iPt01.Y - 100)
                iPLineEnd1.AddVertexAt(1, iPt08, 0.0, 0.0, 0.0)

                Dim Point3dCollection9 As New Point3dCollection()
                iPLineEnd1.IntersectWith(Gutter, Intersect.ExtendBoth, Point3dCollection9, IntPtr.Zero, IntPtr.Zero)

                Dim pointInnerBottom As New Point2d(Point3dCollection9(0).X, Point3dCollection9(0).Y)
                Dim iCivilPoint6 As PointInMem = ConvertAutoCADPoint2dToCivil3dPoint(pointInnerBottom)
                iPts(7) = oPoints.Add(iCivilPoint6.Offset, iCivilPoint6.Elevation, FDOTSAUtilities.FormatCodes(PointCodeDefault, ","))
            End If

            ' Same code scheme as the default layout in reverse order: slope codes on the first
            ' face, top codes on the bottom and rim spans, bottom codes on the underside.
            iLinks(0) = oLinks.Add(iPts(0), iPts(1), FDOTSAUtilities.FormatCodes(linkCodeSlope, ","))
            iLinks(1) = oLinks.Add(iPts(1), iPts(2), FDOTSAUtilities.FormatCodes(linkCodeTop, ","))
            iLinks(2) = oLinks.Add(iPts(2), iPts(3), FDOTSAUtilities.FormatCodes(linkCodeDefault, ","))
            iLinks(3) = oLinks.Add(iPts(3), iPts(4), FDOTSAUtilities.FormatCodes(linkCodeTop, ","))
            iLinks(4) = oLinks.Add(iPts(4), iPts(5), FDOTSAUtilities.FormatCodes(linkCodeDefault, ","))
            iLinks(5) = oLinks.Add(iPts(5), iPts(6), FDOTSAUtilities.FormatCodes(linkCodeBottom, ","))
            iLinks(6) = oLinks.Add(iPts(6), iPts(7), FDOTSAUtilities.FormatCodes(linkCodeBottom, ","))
            iLinks(7) = oLinks.Add(iPts(7), iPts(0), FDOTSAUtilities.FormatCodes(linkCodeDefault, ","))

        End If

        'Draw the shape in the drawing
        Dim BasicShape As Shape
        ' The shape takes all eight links in array order as its closed boundary and gets the Ditch
        ' code.
        BasicShape = oShapes.Add(iLinks, CodesSpecific.Codes.Ditch.Code)

    End Sub

    ''' <summary>
    ''' Maps the corridor offset to X and the elevation to Y, so the AutoCAD 2D geometry works
    ''' directly in the cross-section plane.
    ''' </summary>
    Private Function ConvertCivil3dPointToAutoCADPoint2d(ByVal point As Point) As Point2d
        ' Function converting a Civil3d Point to an AutoCAD Point2d
        Dim cacadPT As New Point2d(point.Offset, point.Elevation)
        Return cacadPT
    End Function    'ConvertCivil3dPointToAutoCADPoint2d

    ''' <summary>
    ''' Inverse mapping: X becomes Offset and Y becomes Elevation; DrawImplement reads only these
    ''' two values from it when adding the real point.
    ''' </summary>
    Private Function ConvertAutoCADPoint2dToCivil3dPoint(ByVal point2d As Point2d) As PointInMem
        ' Function converting an AutoCAD Point2d to a Civil3d Point
        Dim cao As New PointInMem
        cao.Offset = point2d.X
        cao.Elevation = point2d.Y
        Return cao
    End Function    'ConvertAutoCADPoint2dToCivil3dPoint

#End Region

End Class  'RaldaNix
