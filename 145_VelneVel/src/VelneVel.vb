Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports ElsaNo

''' <summary>
''' Draws one closed barrier-wall-and-footing shape at each station. D1 is the vertical difference
''' to the LaneConnection target, or the LaneDelta value when there is no target, and D1 picks the
''' footing width.
''' </summary>
Public Class VelneVel
    Inherits SATemplate

    ''' <summary>
    ''' Side 1 mirrors the wall to the left. Any other value draws it to the right.
    ''' </summary>
    Const SideDefault As Integer = 0
    ''' <summary>
    ''' InsertionPoint 1 selects the second drawing branch. Any other value selects the first.
    ''' </summary>
    Const InsertionPointDefault As Integer = 0
    ''' <summary>
    ''' The default D1 of 2.0 falls in the 1.5 to 2.0 band, which gives SectionWidth 2.75.
    ''' </summary>
    Const LaneConnectionHeightDefault As Double = 2.0
    Dim PointCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    ''' <summary>
    ''' LinkCodeDefault is not registered as a parameter, so links coded with it always carry only
    ''' this code.
    ''' </summary>
    Dim LinkCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    Dim TopLinkCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    Dim BottomLinkCodeDefault As String = CodesSpecific.Codes.Datum.Code
    Dim BarrierShapeCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    ''' <summary>
    ''' This is the width for D1 &lt;= 0.5, and it is also the stem width subtracted to get the toe
    ''' D2.
    ''' </summary>
    Dim WallWidthDefault As Double = 2.0
    ''' <summary>
    ''' The footing thickness, used only in the wide-footing shapes.
    ''' </summary>
    Dim SlabDepthDefault As Double = 1.0

    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        ' Initialize parameter values
        Dim ParamDoubles As ParamDoubleCollection = corridorState.ParamsDouble
        Dim ParamLongs As ParamLongCollection = corridorState.ParamsLong
        Dim ParamStrings As ParamStringCollection = corridorState.ParamsString

        ' These names must match the ones read in DrawImplement. If they differ, the read throws
        ' and the default is used without notice.
        ParamLongs.Add("Side", SideDefault)
        ParamLongs.Add("InsertionPoint", InsertionPointDefault)

        ParamDoubles.Add("LaneDelta", LaneConnectionHeightDefault)

        ParamStrings.Add("PointCode", PointCodeDefault)
        ParamStrings.Add("TopLinkCode", TopLinkCodeDefault)
        ParamStrings.Add("BottomLinkCode", BottomLinkCodeDefault)
        ParamStrings.Add("BarrierShapeCode", BarrierShapeCodeDefault)

        ' Note that maximum widths may be added here to limit the joint extents
        ' if this subassembly straddles any stations or alignments, but these
        ' will generally not be necessary.
    End Sub

    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        Dim ParamLongs As ParamLongCollection = corridorState.ParamsLong
        ' DrawImplement looks this name up in ParamsElevationTarget. If it is renamed in only one
        ' place, D1 stays at the LaneDelta value.
        Dim ParamWallTarget As ParamLong = ParamLongs.Add("LaneConnection", 5)
        ParamWallTarget.DisplayName = "Wall Connection Target"

        ' The logical names of the parameters should be specified here.
        ' Note that this is different than what should be specified if
        ' the subassembly straddles an alignment, station, or region.
        ' In general, the default values (the parameter name) are fine.
    End Sub

    ' Note that receiving helper call back and overriding textmodifiercallback,span width and getlogicalname are optional for every implementation of corridorsubassembly.

    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        Dim ParamLongs As ParamLongCollection = corridorState.ParamsLong
        Dim ParamDoubles As ParamDoubleCollection = corridorState.ParamsDouble
        Dim ParamStrings As ParamStringCollection = corridorState.ParamsString
        Dim ParamElevations As Autodesk.Civil.Runtime.ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim points As PointCollection = corridorState.Points
        Dim links As LinkCollection = corridorState.Links
        Dim shapes As ShapeCollection = corridorState.Shapes

        Dim side As Long
        Try
            ' Every parameter read falls back to its constant default, so a missing value never
            ' stops drawing.
            side = ParamLongs.Value("Side")
        Catch
            side = SideDefault
        End Try

        Dim dirSign As Integer = 1
        ' dirSign multiplies every horizontal step, so the left wall is an exact mirror of the
        ' right one.
        If side = 1 Then
            ' LeftSide
            dirSign = -1
        End If

        Dim insertionPoint As Long
        Try
            insertionPoint = ParamLongs.Value("InsertionPoint")
        Catch
            insertionPoint = InsertionPointDefault
        End Try

        Dim D1 As Double
        Try
            D1 = ParamDoubles.Value("LaneDelta")
        Catch
            D1 = LaneConnectionHeightDefault
        End Try

        Dim PointCode As String
        Try
            ' The default code is always appended, and FormatCodes splits the list at commas. If
            ' the user value equals the default, the code appears twice.
            PointCode = ParamStrings.Value("PointCode") & "," & PointCodeDefault
        Catch ex As Exception
            PointCode = PointCodeDefault
        End Try

        Dim TopLinkCode As String
        Try
            TopLinkCode = ParamStrings.Value("TopLinkCode") & "," & TopLinkCodeDefault
        Catch ex As Exception
            TopLinkCode = TopLinkCodeDefault
        End Try

        Dim BottomLinkCode As String
        Try
            BottomLinkCode = ParamStrings.Value("BottomLinkCode") & "," & BottomLinkCodeDefault
        Catch ex As Exception
            BottomLinkCode = BottomLinkCodeDefault
        End Try

        Dim BarrShapeCode As String
        Try
            BarrShapeCode = ParamStrings.Value("BarrierShapeCode") & "," & BarrierShapeCodeDefault
        Catch ex As Exception
            BarrShapeCode = BarrierShapeCodeDefault
        End Try

        Dim FC As Double
        FC = D1
        Dim bWcnctOK As Boolean = False
        Dim corridorAlignment As Alignment = Nothing
        Dim corridorAlignmentId As Autodesk.AutoCAD.DatabaseServices.ObjectId = Nothing
        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager
        tm = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase.TransactionManager

        'CsharpVariables'
        Dim ELTarget As ParamElevationTargetCollection = corridorState.ParamsElevationTarget

        Dim PVI As New PointInMem ' CalculateCrownPoint
        Dim FLP As Double ' CalculateFinshedLanePoint

        ' Initialize variables
        'EndCsharpVariables'

        FLP = 0.0

        Dim LCElev As Double
        LCElev = 2.0

        ' FLP is still 0 here, so FC equals the LaneDelta value. The target lookup below sets FC
        ' again from the new D1. FC sets the step height in the D1 <= 0.5 shapes.
        FC = D1 - FLP

        ' calculate horizontal widths
        ' Barrier reference corridor state

        '*********************Begin Alignment Code******************************'
        If corridorState.Mode = CorridorMode.ProcessingBaseline Then

            ' Only baseline processing replaces D1 with a target difference. In other modes D1
            ' stays the LaneDelta value. PVI.Elevation is the reference elevation for that
            ' difference.
            Call FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, corridorAlignmentId, PVI)

            ' Now get the profile elevations
            ' Calculate the slope of the cross slope

            ' get surface elevation at the appropriate station and offset
            FLP = PVI.Elevation

            ' Any exception, such as no target being assigned or no elevation at this station, is
            ' swallowed, and D1 keeps the parameter value.
            Try
                Dim ELEMTarget As SlopeElevationTarget = ParamElevations.Value("LaneConnection")
                LCElev = ELEMTarget.GetElevation(corridorAlignmentId, corridorState.CurrentStation)
                bWcnctOK = True
                ' Math.Abs gives the same band whether the target is above or below. Which side is
                ' drawn lower comes from InsertionPoint, not from this sign. For example, target
                ' 101.8 and origin 100.0 give D1 = 1.8 and SectionWidth 2.75.
                D1 = Math.Abs(LCElev - PVI.Elevation)
                FC = D1
            Catch ex As Exception
                ' No elevation found,
            End Try
        End If
        '************************End Alignment Code*************************************'

        Dim lvalid As Boolean = False
        Dim SectionWidth As Double = WallWidthDefault

        ' Each band includes its upper bound: D1 = 1.0 gives 2, and 1.0001 gives 2.5. D1 <= 0.5,
        ' including a negative LaneDelta, keeps width 2.0 and selects the low-step shape. The 2.5
        ' to 3.0 and 3.0 to 3.5 bands share 3.25.
        If D1 <= 0.5 Then
            lvalid = True
        ElseIf D1 > 0.5 And D1 <= 1 Then
            SectionWidth = 2
        ElseIf D1 > 1.0 And D1 <= 1.5 Then
            SectionWidth = 2.5
        ElseIf D1 > 1.5 And D1 <= 2.0 Then
            SectionWidth = 2.75
        ElseIf D1 > 2.0 And D1 <= 2.5 Then
            SectionWidth = 3
        ElseIf D1 > 2.5 And D1 <= 3.0 Then
            SectionWidth = 3.25
        ElseIf D1 > 3.0 And D1 <= 3.5 Then
            SectionWidth = 3.25
        ElseIf D1 > 3.5 And D1 <= 4.0 Then
            SectionWidth = 3.5
        Else
            ' Above 4.0, and for NaN, which fails every comparison, an error is recorded and
            ' nothing is drawn at this station.
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CorridorError.User1, " Vertical difference between lanes/shoulders to large: " & D1.ToString() & " ", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If Not insertionPoint = 1 Then
            ' The targets connect to the corridor feature line.
            If lvalid Then
                ' allocate array for links and points
                ' Use temporary arrays to create the links and points
                Dim arP(10) As Point ' Points (array) - Barrier wall
                ' Link i joins point i to point i+1, and the last link returns to arP(0), forming
                ' the closed loop passed to shapes.Add. A bound of 10 means 11 slots, and all of
                ' them are filled.
                Dim arL(10) As Link ' Links (array) - Barrier wall

                arP(0) = points.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ",")) ' bottom of wall
                ' With FC = 2 the footing bottom is at -(4/3 + 2) = -3.333. arP(3) ends at -FC =
                ' -2, so the far side sits FC below the origin.
                arP(1) = points.Add(arP(0).Offset, arP(0).Elevation - (4.0 / 3 + FC), ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(2) = points.Add(arP(1).Offset + SectionWidth * dirSign, arP(1).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(3) = points.Add(arP(2).Offset, arP(2).Elevation + 4.0 / 3, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' 5 points below are for the main part of the wall with sloped edges, the back slope has no angle (straight up and down)
                arP(4) = points.Add(arP(3).Offset, arP(3).Elevation + 1 / 4.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(5) = points.Add(arP(4).Offset - 5.0 / 12 * dirSign, arP(4).Elevation + 7.0 / 12, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(6) = points.Add(arP(5).Offset - 3.0 / 16 * dirSign, arP(5).Elevation + 11 / 6.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' This elevation comes from arP(0), not from the chain. arP(6) is at 8/3 - FC, so
                ' this vertical step equals FC.
                arP(7) = points.Add(arP(6).Offset, arP(0).Elevation + 8 / 3.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(8) = points.Add(arP(7).Offset - 19.0 / 24 * dirSign, arP(7).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(9) = points.Add(arP(8).Offset - 3.0 / 16 * dirSign, arP(8).Elevation - 11 / 6.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The back face is vertical at offset 0, from 1/4 down to the origin.
                arP(10) = points.Add(arP(0).Offset, arP(0).Elevation + 1 / 4.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ",")) ' end back of wall

                arL(0) = links.Add(arP(0), arP(1), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Left Vertical Slope
                arL(1) = links.Add(arP(1), arP(2), ElsaNo.FDOTSAUtilities.FormatCodes(BottomLinkCode, ",")) ' Top Slope
                arL(2) = links.Add(arP(2), arP(3), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Right Vertical Slope
                arL(3) = links.Add(arP(3), arP(4), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Top Slope
                arL(4) = links.Add(arP(4), arP(5), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(5) = links.Add(arP(5), arP(6), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Top Slope
                arL(6) = links.Add(arP(6), arP(7), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(7) = links.Add(arP(7), arP(8), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(8) = links.Add(arP(8), arP(9), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(9) = links.Add(arP(9), arP(10), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(10) = links.Add(arP(10), arP(0), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Right Vertical Slope

                ' Add the shape using the link array that was created
                shapes.Add(arL, ElsaNo.FDOTSAUtilities.FormatCodes(BarrShapeCode, ","))
            Else
                ' need non-cut off shape here
                Dim arP(12) As Point ' Points (array) - Barrier wall
                Dim arL(12) As Link ' Links (array) - Barrier wall
                Dim D2 As Double
                ' D2 is the toe beyond the stem: D1 = 1.8 gives 2.75 - 2.0 = 0.75. For 0.5 < D1 <=
                ' 1, D2 is 0 and arP(2) lands on arP(1).
                D2 = SectionWidth - WallWidthDefault

                arP(0) = points.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ",")) ' bottom of wall
                ' The footing top on the origin side is 5/6 below the origin. With a slab depth of
                ' 1, the footing bottom is at -11/6.
                arP(1) = points.Add(arP(0).Offset, arP(0).Elevation - 5.0 / 6, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(2) = points.Add(arP(1).Offset - D2 * dirSign, arP(1).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(3) = points.Add(arP(2).Offset, arP(2).Elevation - SlabDepthDefault, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' -D2 + SectionWidth always equals WallWidthDefault, so the far face sits at
                ' offset 2.0 times dirSign.
                arP(4) = points.Add(arP(3).Offset + SectionWidth * dirSign, arP(3).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The far face rises from -11/6 to +D1, so here the far side is D1 above the
                ' origin.
                arP(5) = points.Add(arP(4).Offset, arP(4).Elevation + D1 + 11.0 / 6, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' 5 points below are for the main part of the wall with sloped edges, the back slope has no angle (straight up and down)
                arP(6) = points.Add(arP(5).Offset, arP(5).Elevation + 1 / 4.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(7) = points.Add(arP(6).Offset - 5.0 / 12 * dirSign, arP(6).Elevation + 7.0 / 12, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(8) = points.Add(arP(7).Offset - 3.0 / 16 * dirSign, arP(7).Elevation + 11 / 6.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(9) = points.Add(arP(8).Offset - 19.0 / 24 * dirSign, arP(8).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' 29/48 = 2 - 5/12 - 3/16 - 19/24, which puts arP(10) directly below arP(9) and D1
                ' lower. If any of those steps changes, this fraction must be recomputed.
                arP(10) = points.Add(arP(0).Offset + 29.0 / 48 * dirSign, arP(0).Elevation + 8 / 3.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' These steps mirror the far face's 3/16 and 5/12 steps, on the origin side.
                arP(11) = points.Add(arP(0).Offset + 5.0 / 12 * dirSign, arP(0).Elevation + 5 / 6.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(12) = points.Add(arP(0).Offset, arP(0).Elevation + 1 / 4.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ",")) ' end back or wall

                arL(0) = links.Add(arP(0), arP(1), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Left Vertical Slope
                arL(1) = links.Add(arP(1), arP(2), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Top Slope
                arL(2) = links.Add(arP(2), arP(3), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Left Vertical Slope
                arL(3) = links.Add(arP(3), arP(4), ElsaNo.FDOTSAUtilities.FormatCodes(BottomLinkCode, ",")) ' Bottom Slope
                arL(4) = links.Add(arP(4), arP(5), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Right Vertical Slope
                arL(5) = links.Add(arP(5), arP(6), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Top Slope
                arL(6) = links.Add(arP(6), arP(7), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Top Slope
                arL(7) = links.Add(arP(7), arP(8), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(8) = links.Add(arP(8), arP(9), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(9) = links.Add(arP(9), arP(10), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(10) = links.Add(arP(10), arP(11), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(11) = links.Add(arP(11), arP(12), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(12) = links.Add(arP(12), arP(0), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Right Vertical Slope

                ' Add the shape using the link array that was created
                shapes.Add(arL, ElsaNo.FDOTSAUtilities.FormatCodes(BarrShapeCode, ","))
            End If
        Else
            ' The targets connect to vertical extensions from the top
            ' of the corridor subassembly.
            If lvalid Then
                ' allocate array for links and points
                ' Use temporary arrays to create the links and points
                Dim arP(10) As Point ' Points (array) - Barrier wall
                Dim arL(10) As Link ' Links (array) - Barrier wall

                arP(0) = points.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ",")) ' bottom of wall
                ' In this branch arP(3) ends at +FC. With FC = 2 the footing bottom is at -4/3 and
                ' the far top edge is at +2.
                arP(1) = points.Add(arP(0).Offset, arP(0).Elevation - 4.0 / 3, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(2) = points.Add(arP(1).Offset + SectionWidth * dirSign, arP(1).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(3) = points.Add(arP(2).Offset, arP(2).Elevation + 4.0 / 3 + FC, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' 5 points below are for the main part of the wall with sloped edges, the back slope has no angle (straight up and down)
                arP(4) = points.Add(arP(3).Offset, arP(3).Elevation + 1 / 4.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(5) = points.Add(arP(4).Offset - 5.0 / 12 * dirSign, arP(4).Elevation + 7.0 / 12, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(6) = points.Add(arP(5).Offset - 3.0 / 16 * dirSign, arP(5).Elevation + 11 / 6.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(7) = points.Add(arP(6).Offset - 19.0 / 24 * dirSign, arP(6).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' This elevation is fixed at 8/3 from arP(0). arP(7) is at FC + 8/3, so this step
                ' drops FC.
                arP(8) = points.Add(arP(7).Offset, arP(0).Elevation + 8 / 3.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(9) = points.Add(arP(8).Offset - 3.0 / 16 * dirSign, arP(8).Elevation - 11 / 6.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(10) = points.Add(arP(0).Offset, arP(0).Elevation + 1 / 4.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ",")) ' end back of wall

                arL(0) = links.Add(arP(0), arP(1), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Left Vertical Slope
                arL(1) = links.Add(arP(1), arP(2), ElsaNo.FDOTSAUtilities.FormatCodes(BottomLinkCode, ",")) ' Bottom Slope
                arL(2) = links.Add(arP(2), arP(3), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Vertical Right Slope
                arL(3) = links.Add(arP(3), arP(4), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Top Slope
                arL(4) = links.Add(arP(4), arP(5), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(5) = links.Add(arP(5), arP(6), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Top Slope
                arL(6) = links.Add(arP(6), arP(7), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(7) = links.Add(arP(7), arP(8), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(8) = links.Add(arP(8), arP(9), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(9) = links.Add(arP(9), arP(10), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(10) = links.Add(arP(10), arP(0), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Right Vertical Slope

                ' Add the shape using the link array that was created
                shapes.Add(arL, ElsaNo.FDOTSAUtilities.FormatCodes(BarrShapeCode, ","))
            Else
                ' need non-cut off shape here
                Dim arP(12) As Point ' Points (array) - Barrier wall
                Dim arL(12) As Link ' Links (array) - Barrier wall
                Dim D2 As Double
                D2 = SectionWidth - WallWidthDefault

                arP(0) = points.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ",")) ' bottom of wall
                ' The footing bottom is D1 + 11/6 below the origin. D1 = 1.8 puts it at -3.633.
                arP(1) = points.Add(arP(0).Offset, arP(0).Elevation - D1 - 11.0 / 6, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(2) = points.Add(arP(1).Offset + SectionWidth * dirSign, arP(1).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(3) = points.Add(arP(2).Offset, arP(2).Elevation + SlabDepthDefault, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' Here the toe D2 projects past the far face. In the InsertionPoint 0 branch it
                ' projects behind the origin instead.
                arP(4) = points.Add(arP(3).Offset - D2 * dirSign, arP(3).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(5) = points.Add(arP(4).Offset, arP(4).Elevation + 5.0 / 6, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' 5 points below are for the main part of the wall with sloped edges, the back slope has no angle (straight up and down)
                arP(6) = points.Add(arP(5).Offset, arP(5).Elevation + 1 / 4.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(7) = points.Add(arP(6).Offset - 5.0 / 12 * dirSign, arP(6).Elevation + 7.0 / 12, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(8) = points.Add(arP(7).Offset - 3.0 / 16 * dirSign, arP(7).Elevation + 11 / 6.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' 67/48 = 2 - 5/12 - 3/16, so arP(9) sits directly above arP(8), a rise of D1.
                arP(9) = points.Add(arP(0).Offset + 67.0 / 48 * dirSign, arP(0).Elevation + 8 / 3.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' 67/48 - 19/24 = 29/48, which is the same top-edge offset used on the origin side
                ' in the other branch.
                arP(10) = points.Add(arP(9).Offset - 19.0 / 24 * dirSign, arP(9).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(11) = points.Add(arP(0).Offset + 5.0 / 12 * dirSign, arP(0).Elevation + 5 / 6.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ","))
                arP(12) = points.Add(arP(0).Offset, arP(0).Elevation + 1 / 4.0, ElsaNo.FDOTSAUtilities.FormatCodes(PointCode, ",")) ' end back or wall

                arL(0) = links.Add(arP(0), arP(1), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Left Vertical Slope
                arL(1) = links.Add(arP(1), arP(2), ElsaNo.FDOTSAUtilities.FormatCodes(BottomLinkCode, ",")) ' Bottom Slope
                arL(2) = links.Add(arP(2), arP(3), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Left Vertical Slope
                arL(3) = links.Add(arP(3), arP(4), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Top Slope
                arL(4) = links.Add(arP(4), arP(5), ElsaNo.FDOTSAUtilities.FormatCodes(LinkCodeDefault, ",")) ' Right Vertical Slope
                arL(5) = links.Add(arP(5), arP(6), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Top Slope
                arL(6) = links.Add(arP(6), arP(7), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(7) = links.Add(arP(7), arP(8), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(8) = links.Add(arP(8), arP(9), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(9) = links.Add(arP(9), arP(10), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(10) = links.Add(arP(10), arP(11), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(11) = links.Add(arP(11), arP(12), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Bottom Slope
                arL(12) = links.Add(arP(12), arP(0), ElsaNo.FDOTSAUtilities.FormatCodes(TopLinkCode, ",")) ' Right Vertical Slope

                ' Add the shape using the link array that was created
                shapes.Add(arL, ElsaNo.FDOTSAUtilities.FormatCodes(BarrShapeCode, ","))
            End If
        End If

    End Sub

End Class
