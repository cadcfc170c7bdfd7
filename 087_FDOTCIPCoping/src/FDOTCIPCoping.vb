' Builds a cast-in-place coping cross-section as a corridor subassembly. The overridden hooks
' register a top-of-coping elevation target, the geometric and code inputs, and two output
' parameters. DrawImplement then reads them back, validates them and draws one closed seven-point
' shape. Inputs that cannot be read fall back to the class constants, and any failed check stops
' the calculation before points are added. The first point sits at the target elevation relative
' to the subassembly origin, while Side and InsertionLocation choose mirroring and one of two
' outlines.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

Public Class FDOTCIPCoping
    Inherits ElsaNo.SATemplate

    'Constants
    Private Const SideDefault As Integer = 0
    Private Const InsertionLocationDefault As Integer = 0
    Private Const CopingHeightDefault As Double = 2.0
    Private Const CopingWidthDefault As Double = 1.0
    Private Const WallThicknessDefault As Double = 0.5
    Private Const WallGapDefault As Double = 0.0625
    Private Const KeyCoverDefault As Double = 0.75
    ''' <summary>
    ''' Not a constant because its value comes from the shared code table at run time; it is the
    ''' default code given to the finished shape.
    ''' </summary>
    Private CopingShapeCodeDefault As String = ElsaNo.CodesSpecific.Codes.PrecastCoping.Code

    ''' <summary>
    ''' Registers the target under the name "TopCopingControlElevation", which DrawImplement reads
    ''' back; if the two strings differ, the lookup fails silently and the top stays at the origin
    ''' elevation.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        Dim paramCollection As ParamLongCollection = corridorState.ParamsLong
        Dim mylog As ParamLong = paramCollection.Add("TopCopingControlElevation", 5)
        mylog.DisplayName = "Target Top Coping Elevation"
    End Sub

    ''' <summary>
    ''' Each name added here is read back in DrawImplement with the same string, so renaming one
    ''' side alone makes the draw step fall back to the constant.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        'Geometric Parameters
        Dim doubleCollection As ParamDoubleCollection = corridorState.ParamsDouble
        doubleCollection.Add("CopingHeight", CopingHeightDefault)
        doubleCollection.Add("CopingWidth", CopingWidthDefault)
        doubleCollection.Add("WallThickness", WallThicknessDefault)
        doubleCollection.Add("WallGap", WallGapDefault)
        doubleCollection.Add("KeyCover", KeyCoverDefault)
        Dim longCollection As ParamLongCollection = corridorState.ParamsLong
        longCollection.Add("Side", SideDefault)
        longCollection.Add("InsertionLocation", InsertionLocationDefault)
        'code of shape
        Dim stringCollection As ParamStringCollection = corridorState.ParamsString
        stringCollection.Add("CopingShapeCode", CopingShapeCodeDefault)
    End Sub

    ''' <summary>
    ''' KeyCover and WallThickness are registered again with output access, so the values written
    ''' back at the end of DrawImplement are exposed as outputs.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        'Output Parameters
        Dim doubleCollection As ParamDoubleCollection = corridorState.ParamsDouble

        Dim KeyCover As IParam = doubleCollection.Add("KeyCover", KeyCoverDefault)
        KeyCover.DisplayName = "Key Cover"

        If KeyCover IsNot Nothing Then
            KeyCover.Access = ParamAccessType.Output
        End If

        Dim WallThickness As IParam = doubleCollection.Add("WallThickness", WallThicknessDefault)
        WallThickness.DisplayName = "Wall Thickness"

        If WallThickness IsNot Nothing Then
            WallThickness.Access = ParamAccessType.Output
        End If
    End Sub

    Protected Overrides Sub DrawImplement(corridorState As CorridorState)
        'Target Elevation
        Dim paramElevationTarget As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim Points As PointCollection = corridorState.Points
        Dim Links As LinkCollection = corridorState.Links
        Dim Shapes As ShapeCollection = corridorState.Shapes
        Dim longParams As ParamLongCollection = corridorState.ParamsLong
        Dim doubleParams As ParamDoubleCollection = corridorState.ParamsDouble
        Dim stringParams As ParamStringCollection = corridorState.ParamsString

        'Do Geometric Parameters
        Dim Side As Long
        Dim InsertionLocation As Long
        Dim CopingHeight As Double
        Dim CopingWidth As Double
        Dim WallThickness As Double
        Dim WallGap As Double
        Dim KeyCover As Double
        Dim CopingShapeCode As String

        'Get Values
        Try
            ' Each read falls back to its constant when the value cannot be read, so a missing or
            ' mistyped parameter draws with the default instead of failing.
            Side = longParams.Value("Side")
        Catch
            Side = SideDefault
        End Try

        Try
            InsertionLocation = longParams.Value("InsertionLocation")
        Catch ex As System.Exception
            InsertionLocation = InsertionLocationDefault
        End Try

        Try
            CopingHeight = doubleParams.Value("CopingHeight")
        Catch
            CopingHeight = CopingHeightDefault
        End Try

        Try
            CopingWidth = doubleParams.Value("CopingWidth")
        Catch
            CopingWidth = CopingWidthDefault
        End Try

        Try
            WallThickness = doubleParams.Value("WallThickness")
        Catch
            WallThickness = WallThicknessDefault
        End Try

        Try
            WallGap = doubleParams.Value("WallGap")
        Catch
            WallGap = WallGapDefault
        End Try

        Try
            KeyCover = doubleParams.Value("KeyCover")
        Catch
            KeyCover = KeyCoverDefault
        End Try

        'Get Calling Inputs
        Try
            CopingShapeCode = stringParams.Value("CopingShapeCode")
        Catch
            CopingShapeCode = CopingShapeCodeDefault
        End Try

        ' Every point and link carries this fixed code; only the shape uses the user-supplied
        ' CopingShapeCode.
        Dim codeString As String = "Coping"
        Dim CopingCode As String = "Coping"
        'Do it
        Dim s As Integer = 1
        ' s multiplies every horizontal step, so Side 1 mirrors the outline toward negative
        ' offsets and any other value draws toward positive offsets.
        If (Side = 1) Then
            s = -1
        End If

        ' Every check runs before anything is decided, so one pass logs all bad inputs; a Warning
        ' from the thickness or cover checks still sets the flag and stops drawing just like an
        ' Error.
        Dim invalidParameters As Boolean = False
        If CopingHeight <= 0 Then
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.Error, "Coping height must be larger than zero", corridorState.CurrentSubassemblyName)
            invalidParameters = True
        End If

        If CopingWidth <= 0 Then
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.Error, "Coping width must be larger than zero", corridorState.CurrentSubassemblyName)
            invalidParameters = True
        End If

        If WallThickness <= 0 Then
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.Error, "Wall thickness must be larger than zero", corridorState.CurrentSubassemblyName)
            invalidParameters = True
        ElseIf WallThickness > CopingWidth + (2 * WallGap) Then
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.Warning, "Wall thickness must be less than coping width + 2x wallgap", corridorState.CurrentSubassemblyName)
            invalidParameters = True
        End If

        If KeyCover <= 0 Then
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.Error, "Key cover must be larger than zero", corridorState.CurrentSubassemblyName)
            invalidParameters = True
        ElseIf KeyCover >= CopingHeight Then
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.Warning, "Key cover must be less than coping height", corridorState.CurrentSubassemblyName)
            invalidParameters = True
        End If

        ' A gap of exactly zero is rejected as well as a negative one, so the default 0.0625 must
        ' stay positive.
        If WallGap <= 0 Then
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.Error, "Wall gap may not be negative", corridorState.CurrentSubassemblyName)
            invalidParameters = True
        End If

        ' Nothing is added to Points, Links or Shapes on this path, and the output values are not
        ' written back.
        If invalidParameters = True Then
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.StopCalculation, "Invalid input parameters detected", corridorState.CurrentSubassemblyName)
        Else
            ' Input parameters are fine, so do normal calculations and drawing.
            Dim BulbPoints(6) As Autodesk.Civil.DatabaseServices.Point
            ' VB arrays are sized by upper bound, so both arrays hold seven entries, indices 0 to
            ' 6, one per corner and edge of the closed outline.
            Dim BulbLinks(6) As Autodesk.Civil.DatabaseServices.Link

            Dim pim As New PointInMem()
            Dim alignmentId As Autodesk.AutoCAD.DatabaseServices.ObjectId

            ' Stays 0 when the target lookup below fails, so the first point then sits at the
            ' origin elevation.
            Dim TopElevation As Double = 0
            ' In layout mode no elevation is read and the shape sits at the origin elevation.
            If corridorState.Mode <> CorridorMode.Layout Then

                'Get the current elevations and alignment id.
                ElsaNo.FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, alignmentId, pim)

                'Get top of coping elevation target.
                Dim paramET As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
                Try
                    ' Any failure reading the target or its elevation is swallowed and
                    ' TopElevation keeps 0; a target at 105.0 with an origin elevation of 100.0
                    ' puts the first point 5.0 above the origin.
                    Dim TopCopingTarget As SlopeElevationTarget = paramET.Value("TopCopingControlElevation")
                    Dim TopCopingElevation As Double = TopCopingTarget.GetElevation(corridorState.CurrentAlignmentId, corridorState.CurrentStation)
                    TopElevation = TopCopingElevation - pim.Elevation    'Convert absolute elevation to relative.
                Catch ex As System.Exception
                    'do nothing
                End Try

                Dim transom As Double = 0.0
            End If

            ' Horizontal step used only by the second outline; with the defaults it is 1.0/2 -
            ' 0.0625 - 0.5/2 = 0.1875.
            Dim PointOffset As Double = CopingWidth / 2 - WallGap - WallThickness / 2

            ' With the defaults and s = 1 this outline traces (0,0), (-0.25,0), (-0.25,0.75),
            ' (0.75,0.75), (0.75,-1.25), (0.3125,-1.25), (0.3125,0). The highest edge therefore
            ' sits KeyCover above the target point, and the total depth is CopingHeight.
            If (InsertionLocation = 0) Then
                BulbPoints(0) = Points.Add(0, TopElevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(1) = Points.Add(BulbPoints(0).Offset - ((WallThickness / 2) * s), BulbPoints(0).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(2) = Points.Add(BulbPoints(1).Offset, BulbPoints(1).Elevation + KeyCover, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(3) = Points.Add(BulbPoints(2).Offset + CopingWidth * s, BulbPoints(2).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(4) = Points.Add(BulbPoints(3).Offset, BulbPoints(3).Elevation - CopingHeight, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(5) = Points.Add(BulbPoints(0).Offset + ((WallThickness / 2 + WallGap) * s), BulbPoints(4).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(6) = Points.Add(BulbPoints(5).Offset, BulbPoints(0).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))

            Else
                ' Every InsertionLocation other than 0 uses this outline; with the defaults and s
                ' = 1 it traces (0,0), (1,0), (1,-2), (0.8125,-2), (0.8125,-0.75), (0.5,-0.75),
                ' (0,-0.75). The top edge lies on the target, and the notch rises CopingHeight -
                ' KeyCover from the bottom.
                BulbPoints(0) = Points.Add(0, TopElevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(1) = Points.Add(BulbPoints(0).Offset + CopingWidth * s, BulbPoints(0).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(2) = Points.Add(BulbPoints(1).Offset, BulbPoints(1).Elevation - CopingHeight, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(3) = Points.Add(BulbPoints(2).Offset - (PointOffset * s), BulbPoints(2).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(4) = Points.Add(BulbPoints(3).Offset, BulbPoints(3).Elevation + (CopingHeight - KeyCover), ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(5) = Points.Add(BulbPoints(4).Offset - ((WallThickness / 2 + WallGap) * s), BulbPoints(4).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
                BulbPoints(6) = Points.Add(BulbPoints(0).Offset, BulbPoints(5).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(CopingCode, ","))
            End If

            ' Only the value 1 tags the edge from point 0 to point 1 with the Top code; a value
            ' such as 2 draws the second outline with no Top code on any link.
            If (InsertionLocation = 1) Then
                'Bottom of inverted coping sides for TC-D-5.1.
                BulbLinks(0) = Links.Add(BulbPoints(0), BulbPoints(1), ElsaNo.FDOTSAUtilities.FormatCodes(codeString + "," + ElsaNo.CodesSpecific.Codes.Top.Code, ","))
            Else
                'Normal.
                BulbLinks(0) = Links.Add(BulbPoints(0), BulbPoints(1), ElsaNo.FDOTSAUtilities.FormatCodes(codeString, ","))
            End If

            ' Links follow the point order, so the seven links form one closed loop that ends back
            ' at point 0 for the shape.
            BulbLinks(1) = Links.Add(BulbPoints(1), BulbPoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(codeString, ","))
            BulbLinks(2) = Links.Add(BulbPoints(2), BulbPoints(3), ElsaNo.FDOTSAUtilities.FormatCodes(codeString, ","))
            BulbLinks(3) = Links.Add(BulbPoints(3), BulbPoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(codeString, ","))
            BulbLinks(4) = Links.Add(BulbPoints(4), BulbPoints(5), ElsaNo.FDOTSAUtilities.FormatCodes(codeString, ","))


            ' Only the value 0 tags the edge from point 5 to point 6, the vertical side at offset
            ' 0.3125 in the default trace.
            If (InsertionLocation = 0) Then
                'Top for TC-D-5.1.
                BulbLinks(5) = Links.Add(BulbPoints(5), BulbPoints(6), ElsaNo.FDOTSAUtilities.FormatCodes(codeString + "," + ElsaNo.CodesSpecific.Codes.Top.Code, ","))
            Else
                'Sides for TC-D-5.2-5.4.
                BulbLinks(5) = Links.Add(BulbPoints(5), BulbPoints(6), ElsaNo.FDOTSAUtilities.FormatCodes(codeString, ","))
            End If

            BulbLinks(6) = Links.Add(BulbPoints(6), BulbPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(codeString, ","))

            ' The shape takes the whole link array and the chosen code, which defaults to the
            ' PrecastCoping code from the shared table.
            Shapes.Add(BulbLinks, ElsaNo.FDOTSAUtilities.FormatCodes(CopingShapeCode, ","))
            ' Writes the validated values back to the parameters registered as outputs; this
            ' happens only when drawing succeeded.
            doubleParams.Add("KeyCover", KeyCover)
            doubleParams.Add("WallThickness", WallThickness)
        End If
    End Sub 'Draw

End Class
