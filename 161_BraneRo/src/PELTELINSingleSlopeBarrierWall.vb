' Builds a roadway barrier cross-section as a single closed shape of points and links in a Civil
' 3D corridor subassembly, with an optional footing under it. GetInputParametersImplement
' registers the named input parameters and their defaults. DrawImplement reads the same names
' back, falling back to each default if a lookup throws. It then picks a fixed outline from three
' switches: FootingDepth zero or nonzero, TypeofBarrier 0/1 or any other value, and the
' InsertionPoint value. Every outline is traced point by point from the origin, and SideDirection
' mirrors the offsets. The points are linked in order back to the origin, and that loop of links
' becomes the shape.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo

''' <summary>
''' The two overrides share the parameter names only as string keys, such as "Side" and
''' "TypeofBarrier", so a rename must be made in both methods or DrawImplement will silently use the
''' default.
''' </summary>
Public Class PELTELINSingleSlopeBarrierWall : Inherits SATemplate


    ''' <summary>
    ''' Side 0 keeps offsets positive. Only the value 1 mirrors them (see SideDirection in
    ''' DrawImplement).
    ''' </summary>
    Private Const SideDefault As Integer = 0
    ''' <summary>
    ''' With the default 0, the sloped face starts at the origin in every branch. The value 1 puts
    ''' the vertical face at the origin instead.
    ''' </summary>
    Private Const InsertionPointDefault As Integer = 0
    ''' <summary>
    ''' Values 0 and 1 select the plain barrier profiles. Any other value selects the taller
    ''' combination profile.
    ''' </summary>
    Private Const BarrierTypeIndexDefault As Integer = 0
    Dim PointCodeDefault As String = ElsaNo.CodesSpecific.Codes.Barrier.Code
    Dim LinkCodeDefault As String = ElsaNo.CodesSpecific.Codes.Barrier.Code
    ''' <summary>
    ''' A comma-joined pair of codes, split later by FormatCodes with "," as the separator. The top
    ''' links carry both codes.
    ''' </summary>
    Dim TopLinkCodeDefault As String = ElsaNo.CodesSpecific.Codes.Barrier.Code + "," + ElsaNo.CodesSpecific.Codes.Top.Code
    Dim BottomLinkCodeDefault As String = ElsaNo.CodesSpecific.Codes.Datum.Code
    Dim BarrierShapeCodeDefault As String = ElsaNo.CodesSpecific.Codes.Barrier.Code
    Dim BarrierWidthDefault As Double = 1.25
    ''' <summary>
    ''' Sets how far the barrier body extends below the origin, as a positive number that
    ''' DrawImplement subtracts from elevation.
    ''' </summary>
    Dim SubSurfaceBarrierDepthDefault As Double = 2.0
    ''' <summary>
    ''' A zero footing depth sends DrawImplement down the no-footing branch, so by default no
    ''' footing is drawn.
    ''' </summary>
    Dim FootingDepthDefault As Double = 0.0
    Dim SlopeDefault As Double = 0.0


    ''' <summary>
    ''' Calls the base implementation first, then adds this subassembly's integer, double and string
    ''' parameters with the defaults from the fields above.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)

        MyBase.GetInputParametersImplement(corridorState)

        Dim doubleParams As ParamDoubleCollection = corridorState.ParamsDouble
        Dim intParams As ParamLongCollection = corridorState.ParamsLong
        Dim strParams As ParamStringCollection = corridorState.ParamsString
        intParams.Add("Side", SideDefault)
        intParams.Add("InsertionPoint", InsertionPointDefault)
        intParams.Add("TypeofBarrier", BarrierTypeIndexDefault)
        doubleParams.Add("SubSurfaceBarrierDepth", SubSurfaceBarrierDepthDefault)
        doubleParams.Add("FootingDepth", FootingDepthDefault)
        strParams.Add("PointCode", PointCodeDefault)
        strParams.Add("TopLinkCode", TopLinkCodeDefault)
        strParams.Add("BottomLinkCode", BottomLinkCodeDefault)
        strParams.Add("BarrierShapeCode", BarrierShapeCodeDefault)

    End Sub
    ''' <summary>
    ''' Reads every parameter, builds the point array, the link array that closes the loop, and one
    ''' shape. It never returns a value; its output is what it adds to corridorState.Points, Links
    ''' and Shapes.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        Dim intParams As ParamLongCollection
        Dim dblParams As ParamDoubleCollection
        Dim strParams As ParamStringCollection
        Dim Points As PointCollection
        Dim Links As LinkCollection
        Dim Shapes As ShapeCollection
        intParams = corridorState.ParamsLong
        dblParams = corridorState.ParamsDouble
        strParams = corridorState.ParamsString
        Points = corridorState.Points
        Links = corridorState.Links
        Shapes = corridorState.Shapes

        ' Each read is wrapped separately, so one missing or unreadable parameter falls back to
        ' its own default without affecting the others.
        Dim Side As Long
        Try
            Side = intParams.Value("Side")
        Catch
            Side = SideDefault
        End Try
        ' Every horizontal increment below is multiplied by SideDirection. Side = 1 draws the
        ' mirror image to negative offsets, and any other value (0, 2, -1, ...) draws to positive
        ' offsets.
        Dim SideDirection As Integer = 1
        If Side = 1 Then SideDirection = -1
        Dim InsertionPoint As Long
        Try
            InsertionPoint = intParams.Value("InsertionPoint")
        Catch
            InsertionPoint = InsertionPointDefault
        End Try
        ' Branches below test only BarrierType = 0, = 1 or neither, so values such as 2 or -5 both
        ' get the combination profile.
        Dim BarrierType As Long
        Try
            BarrierType = intParams.Value("TypeofBarrier")
        Catch ex As Exception
            BarrierType = BarrierTypeIndexDefault
        End Try

        Dim SubSurfaceBarrierDepth As Double
        Try
            SubSurfaceBarrierDepth = dblParams.Value("SubSurfaceBarrierDepth")
        Catch ex As Exception
            SubSurfaceBarrierDepth = SubSurfaceBarrierDepthDefault
        End Try
        Dim FootingDepth As Double
        Try
            FootingDepth = dblParams.Value("FootingDepth")
        Catch ex As Exception
            FootingDepth = FootingDepthDefault
        End Try

        Dim pointCode As String
        Try
            pointCode = strParams.Value("PointCode")
        Catch ex As Exception
            pointCode = PointCodeDefault
        End Try
        Dim topLinkCode As String
        Try
            topLinkCode = strParams.Value("TopLinkCode")
        Catch ex As Exception
            topLinkCode = TopLinkCodeDefault
        End Try
        Dim bottomLinkCode As String
        Try
            bottomLinkCode = strParams.Value("BottomLinkCode")
        Catch ex As Exception
            bottomLinkCode = BottomLinkCodeDefault
        End Try
        ' The user's shape code is always followed by the default barrier code, e.g. "X" becomes
        ' "X," plus that code. Only if the lookup throws does the shape get the default code
        ' alone.
        Dim shapeCode As String
        Try
            shapeCode = strParams.Value("BarrierShapeCode") + "," + BarrierShapeCodeDefault
        Catch ex As Exception
            shapeCode = BarrierShapeCodeDefault
        End Try

        ' An exact comparison with zero: any nonzero FootingDepth, however small, takes the
        ' footing branch further below.
        If FootingDepth = 0 Then

            ' Six points, six links, one shape. VB's Dim P(5) allocates indices 0 through 5.
            If BarrierType = 0 Or BarrierType = 1 Then ' F Shape or Concrete Barrier No Sound Walls

                Dim P(5) As Point
                Dim PL(5) As Link
                Dim S As Shape
                ' Index 0 is always 0.0 and serves as a "no change" step. The other entries are
                ' fixed profile dimensions written in twelfths, plus the user's below-ground
                ' depth.
                Dim PointIncDist(2) As Double
                Dim PointIncElev(2) As Double
                ' In this no-footing branch only InsertionPoint = 1 takes the mirrored layout; 0,
                ' 2 or any other value takes this one.
                If InsertionPoint <> 1 Then
                    If BarrierType = 0 Then
                        PointIncDist(0) = 0.0
                        ' VB's / operator always divides in floating point, so 1 / 4 is 0.25 and
                        ' this is 7.25/12 ≈ 0.604. Integer division would need \.
                        PointIncDist(1) = (7 + 1 / 4) / 12.0
                        PointIncDist(2) = (7 + 3 / 4) / 12.0
                        PointIncElev(0) = 0.0
                        PointIncElev(1) = 38 / 12.0
                        PointIncElev(2) = -(SubSurfaceBarrierDepth)
                    Else
                        PointIncDist(0) = 0.0
                        ' Type 1 is wider and taller than type 0: 8.5 + 10 = 18.5 twelfths across
                        ' and 44 twelfths high, against 7.25 + 7.75 = 15 and 38.
                        PointIncDist(1) = (8 + 1 / 2) / 12.0
                        PointIncDist(2) = 10.0 / 12.0
                        PointIncElev(0) = 0.0
                        PointIncElev(1) = 44 / 12.0
                        PointIncElev(2) = -(SubSurfaceBarrierDepth)
                    End If
                    ' Each point is placed relative to an earlier one. For type 0 with depth 2 and
                    ' SideDirection 1 this gives P0 (0,0), P1 (0.604, 3.167), P2 (1.25, 3.167), P3
                    ' (1.25, 0), P4 (1.25, -2), P5 (0, -2).
                    P(0) = Points.Add(PointIncDist(0), PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(1) = Points.Add(P(0).Offset + (PointIncDist(1) * SideDirection), P(0).Elevation + PointIncElev(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(2) = Points.Add(P(1).Offset + (PointIncDist(2) * SideDirection), P(1).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    ' Subtracting PointIncElev(1) brings P3 back to the origin's elevation, 3.167
                    ' − 3.167 = 0, so the outside face is vertical.
                    P(3) = Points.Add(P(2).Offset + (PointIncDist(0) * SideDirection), P(2).Elevation - PointIncElev(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(4) = Points.Add(P(3).Offset + (PointIncDist(0) * SideDirection), P(3).Elevation + PointIncElev(2), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    ' P5 takes its offset from P0 but its elevation from P4. That puts it straight
                    ' below the origin at the bottom, so the closing link P5→P0 is vertical.
                    P(5) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(4).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))

                    ' The three links over the exposed top get topLinkCode. The three below-ground
                    ' links, P3→P4→P5→P0, get bottomLinkCode.
                    PL(0) = Links.Add(P(0), P(1), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(1) = Links.Add(P(1), P(2), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(2) = Links.Add(P(2), P(3), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(3) = Links.Add(P(3), P(4), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(4) = Links.Add(P(4), P(5), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(5) = Links.Add(P(5), P(0), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    ' PL lists the links in traversal order, P0→P1→…→P5→P0, forming one closed
                    ' loop for the shape.
                    S = Shapes.Add(PL, FDOTSAUtilities.FormatCodes(shapeCode, ","))
                Else
                    ' Same widths as above, in reverse order, so the vertical face rises from the
                    ' origin and the slope falls at the far side.
                    If BarrierType = 0 Then
                        PointIncDist(0) = 0.0
                        PointIncDist(1) = (7 + 3 / 4) / 12.0
                        PointIncDist(2) = (7 + 1 / 4) / 12.0
                        PointIncElev(0) = 0.0
                        PointIncElev(1) = 38 / 12.0
                        PointIncElev(2) = -(SubSurfaceBarrierDepth)
                    Else
                        PointIncDist(0) = 0.0
                        PointIncDist(1) = (10.0 / 12.0)
                        PointIncDist(2) = (8 + 1 / 2) / 12.0
                        PointIncElev(0) = 0.0
                        PointIncElev(1) = 44 / 12.0
                        PointIncElev(2) = -(SubSurfaceBarrierDepth)
                    End If
                    P(0) = Points.Add(PointIncDist(0), PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    ' For type 0 this gives P1 (0, 3.167), P2 (0.646, 3.167), P3 (1.25, 0), then
                    ' P4 (1.25, -depth) and P5 (0, -depth). The overall width is still 15
                    ' twelfths.
                    P(1) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(0).Elevation + PointIncElev(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(2) = Points.Add(P(1).Offset + (PointIncDist(1) * SideDirection), P(1).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(3) = Points.Add(P(2).Offset + (PointIncDist(2) * SideDirection), P(2).Elevation - PointIncElev(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(4) = Points.Add(P(3).Offset + (PointIncDist(0) * SideDirection), P(3).Elevation + PointIncElev(2), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(5) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(4).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))

                    PL(0) = Links.Add(P(0), P(1), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(1) = Links.Add(P(1), P(2), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(2) = Links.Add(P(2), P(3), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(3) = Links.Add(P(3), P(4), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(4) = Links.Add(P(4), P(5), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(5) = Links.Add(P(5), P(0), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    S = Shapes.Add(PL, FDOTSAUtilities.FormatCodes(shapeCode, ","))
                End If

            Else ' Combination F Shape and Lateral Sound Walls
                ' Seven points and seven links. The extra point adds a vertical rise of 12
                ' twelfths on top of the 44-twelfth barrier, giving 56 in total.
                Dim P(6) As Point
                Dim PL(6) As Link
                Dim S As Shape
                Dim PointIncDist(4) As Double
                Dim PointIncElev(2) As Double
                ' In this branch the array roles are swapped. PointIncDist holds elevation steps
                ' and PointIncElev holds offset steps, so edits must keep that pairing in the
                ' Points.Add calls.
                If InsertionPoint <> 1 Then
                    PointIncDist(0) = 0.0
                    PointIncDist(1) = 44 / 12.0
                    PointIncDist(2) = 12.0 / 12.0
                    ' Dropping 56 twelfths from the top brings P4 back to elevation 0, since 44 +
                    ' 12 − 56 = 0.
                    PointIncDist(3) = -(56.0 / 12.0)
                    PointIncDist(4) = -(SubSurfaceBarrierDepth)
                    PointIncElev(0) = 0.0
                    PointIncElev(1) = (8 + 1 / 2) / 12.0
                    PointIncElev(2) = (10.0 / 12.0)
                    ' With depth 2 and SideDirection 1: P0 (0,0), P1 (0.708, 3.667), P2 (0.708,
                    ' 4.667), P3 (1.542, 4.667), P4 (1.542, 0), P5 (1.542, -2), P6 (0, -2).
                    P(0) = Points.Add(PointIncDist(0), PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(1) = Points.Add(P(0).Offset + (PointIncElev(1) * SideDirection), P(0).Elevation + PointIncDist(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(2) = Points.Add(P(1).Offset + (PointIncElev(0) * SideDirection), P(1).Elevation + PointIncDist(2), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(3) = Points.Add(P(2).Offset + (PointIncElev(2) * SideDirection), P(2).Elevation + PointIncDist(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(4) = Points.Add(P(3).Offset + (PointIncElev(0) * SideDirection), P(3).Elevation + PointIncDist(3), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(5) = Points.Add(P(4).Offset + (PointIncElev(0) * SideDirection), P(4).Elevation + PointIncDist(4), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(6) = Points.Add(P(0).Offset + (PointIncElev(0) * SideDirection), P(5).Elevation + PointIncDist(0), FDOTSAUtilities.FormatCodes(pointCode, ","))

                    ' Four links run over the exposed top, P0 to P4, and take topLinkCode. The
                    ' remaining three run below ground back to P0 and take bottomLinkCode.
                    PL(0) = Links.Add(P(0), P(1), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(1) = Links.Add(P(1), P(2), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(2) = Links.Add(P(2), P(3), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(3) = Links.Add(P(3), P(4), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(4) = Links.Add(P(4), P(5), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(5) = Links.Add(P(5), P(6), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(6) = Links.Add(P(6), P(0), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    S = Shapes.Add(PL, FDOTSAUtilities.FormatCodes(shapeCode, ","))
                Else
                    ' Mirrored layout: rise 56 at the origin, step 10 across, drop 12, then slope
                    ' 8.5 across while dropping 44. This returns to elevation 0 at offset 18.5
                    ' twelfths.
                    PointIncDist(0) = 0.0
                    PointIncDist(1) = (56 / 12.0)
                    PointIncDist(2) = -12 / 12.0
                    PointIncDist(3) = -(44 / 12.0)
                    PointIncDist(4) = -(SubSurfaceBarrierDepth)
                    PointIncElev(0) = 0.0
                    PointIncElev(1) = (10.0 / 12.0)
                    PointIncElev(2) = (8 + 1 / 2) / 12.0
                    ' With depth 2: P1 (0, 4.667), P2 (0.833, 4.667), P3 (0.833, 3.667), P4
                    ' (1.542, 0), P5 (1.542, -2), P6 (0, -2).
                    P(0) = Points.Add(PointIncDist(0), PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(1) = Points.Add(P(0).Offset + (PointIncElev(0) * SideDirection), P(0).Elevation + PointIncDist(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(2) = Points.Add(P(1).Offset + (PointIncElev(1) * SideDirection), P(1).Elevation + PointIncDist(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(3) = Points.Add(P(2).Offset + (PointIncElev(0) * SideDirection), P(2).Elevation + PointIncDist(2), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(4) = Points.Add(P(3).Offset + (PointIncElev(2) * SideDirection), P(3).Elevation + PointIncDist(3), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(5) = Points.Add(P(4).Offset + (PointIncElev(0) * SideDirection), P(4).Elevation + PointIncDist(4), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(6) = Points.Add(P(0).Offset + (PointIncElev(0) * SideDirection), P(5).Elevation + PointIncDist(0), FDOTSAUtilities.FormatCodes(pointCode, ","))

                    PL(0) = Links.Add(P(0), P(1), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(1) = Links.Add(P(1), P(2), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(2) = Links.Add(P(2), P(3), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(3) = Links.Add(P(3), P(4), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(4) = Links.Add(P(4), P(5), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(5) = Links.Add(P(5), P(6), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(6) = Links.Add(P(6), P(0), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    S = Shapes.Add(PL, FDOTSAUtilities.FormatCodes(shapeCode, ","))
                End If
            End If

        Else

            If BarrierType = 0 Or BarrierType = 1 Then ' F Shape or Concrete Barrier No Sound Walls

                ' With a footing the outline grows to ten points. Below the barrier body it adds a
                ' rectangular footing whose top lies at -SubSurfaceBarrierDepth and whose
                ' thickness is FootingDepth.
                Dim P(9) As Point
                Dim PL(9) As Link
                Dim S As Shape
                Dim PointIncDist(4) As Double
                Dim PointIncElev(4) As Double
                ' This branch tests InsertionPoint = 0, unlike the no-footing branch's <> 1. Here
                ' 1, 2 and any other nonzero value all take the outside layout.
                If InsertionPoint = 0 Then '; Inside F Shape
                    If BarrierType = 0 Then
                        PointIncDist(0) = 0.0
                        PointIncDist(1) = (7 + 1 / 4) / 12.0
                        PointIncDist(2) = (7 + 3 / 4) / 12.0
                        ' The footing reaches this far beyond the barrier's far face.
                        PointIncDist(3) = 30.0 / 12.0 'Width of Footer
                        ' This leftward run is the full footing width. Barrier width 15 + 30 − 75
                        ' leaves the footing edge 30 twelfths on the near side of the origin.
                        PointIncDist(4) = -(75 / 12.0) 'Triangle of Footer

                        PointIncElev(0) = 0.0
                        PointIncElev(1) = 38 / 12.0
                        ' Holding the descent separately from the rise brings P3 back to elevation
                        ' 0, as in the no-footing case.
                        PointIncElev(2) = -(38 / 12.0)
                        PointIncElev(3) = -(SubSurfaceBarrierDepth)
                        PointIncElev(4) = -(FootingDepth)
                    Else
                        PointIncDist(0) = 0.0
                        PointIncDist(1) = (8 + 1 / 2) / 12.0
                        PointIncDist(2) = 10.0 / 12.0
                        PointIncDist(3) = 30.0 / 12.0 'Width of Footer
                        ' 6.0 / 12.0 = 0.5, so this is −78.5/12 ≈ −6.542. Type 1 width 18.5 + 30 −
                        ' 78.5 again leaves the footing edge at −30 twelfths.
                        PointIncDist(4) = -(78 + 6.0 / 12.0) / 12.0  'Triangle of Footer

                        PointIncElev(0) = 0.0
                        PointIncElev(1) = 44 / 12.0
                        PointIncElev(2) = -(44 / 12.0)
                        PointIncElev(3) = -(SubSurfaceBarrierDepth)
                        PointIncElev(4) = -(FootingDepth)
                    End If

                    ' Type 0, depth 2, footing 1, SideDirection 1: P3 (1.25, 0), P4 (1.25, -2), P5
                    ' (3.75, -2), P6 (3.75, -3), P7 (-2.5, -3), P8 (-2.5, -2), P9 (0, -2).
                    P(0) = Points.Add(PointIncDist(0), PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(1) = Points.Add(P(0).Offset + (PointIncDist(1) * SideDirection), P(0).Elevation + PointIncElev(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(2) = Points.Add(P(1).Offset + (PointIncDist(2) * SideDirection), P(1).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(3) = Points.Add(P(2).Offset + (PointIncDist(0) * SideDirection), P(2).Elevation + PointIncElev(2), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(4) = Points.Add(P(3).Offset + (PointIncDist(0) * SideDirection), P(3).Elevation + PointIncElev(3), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(5) = Points.Add(P(4).Offset + (PointIncDist(3) * SideDirection), P(4).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(6) = Points.Add(P(5).Offset + (PointIncDist(0) * SideDirection), P(5).Elevation + PointIncElev(4), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(7) = Points.Add(P(6).Offset + (PointIncDist(4) * SideDirection), P(6).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    ' P8 and P9 take P4's elevation, the footing top. The outline therefore climbs
                    ' back from the footing's near corner to the footing top and then runs under
                    ' the origin.
                    P(8) = Points.Add(P(7).Offset + (PointIncDist(0) * SideDirection), P(4).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(9) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(4).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))

                    ' The first three links trace the exposed barrier top. The other seven cover
                    ' the buried body and footing perimeter and take bottomLinkCode.
                    PL(0) = Links.Add(P(0), P(1), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(1) = Links.Add(P(1), P(2), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(2) = Links.Add(P(2), P(3), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(3) = Links.Add(P(3), P(4), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(4) = Links.Add(P(4), P(5), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(5) = Links.Add(P(5), P(6), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(6) = Links.Add(P(6), P(7), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(7) = Links.Add(P(7), P(8), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(8) = Links.Add(P(8), P(9), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(9) = Links.Add(P(9), P(0), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    S = Shapes.Add(PL, FDOTSAUtilities.FormatCodes(shapeCode, ","))
                Else '; Outside F Shape
                    If BarrierType = 0 Then
                        PointIncDist(0) = 0.0
                        PointIncDist(1) = (7 + 3 / 4) / 12.0
                        PointIncDist(2) = (7 + 1 / 4) / 12.0
                        PointIncDist(3) = 30.0 / 12.0 'Width of Footer
                        PointIncDist(4) = -(75 / 12.0) 'Triangle of Footer

                        PointIncElev(0) = 0.0
                        PointIncElev(1) = 38 / 12.0
                        PointIncElev(2) = -(38 / 12.0)
                        PointIncElev(3) = -(SubSurfaceBarrierDepth)
                        PointIncElev(4) = -(FootingDepth)
                    Else
                        PointIncDist(0) = 0.0
                        PointIncDist(1) = (10.0 / 12.0)
                        PointIncDist(2) = (8 + 1 / 2) / 12.0
                        PointIncDist(3) = 30.0 / 12.0 'Width of Footer
                        PointIncDist(4) = -(78 + 6.0 / 12.0) / 12.0 'Triangle of Footer

                        PointIncElev(0) = 0.0
                        PointIncElev(1) = 44 / 12.0
                        PointIncElev(2) = -(44 / 12.0)
                        PointIncElev(3) = -(SubSurfaceBarrierDepth)
                        PointIncElev(4) = -(FootingDepth)
                    End If

                    ' Type 0: P1 (0, 3.167), P2 (0.646, 3.167), P3 (1.25, 0). The footing points
                    ' P4 to P9 then repeat the inside layout's positions.
                    P(0) = Points.Add(PointIncDist(0), PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(1) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(0).Elevation + PointIncElev(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(2) = Points.Add(P(1).Offset + (PointIncDist(1) * SideDirection), P(1).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(3) = Points.Add(P(2).Offset + (PointIncDist(2) * SideDirection), P(2).Elevation + PointIncElev(2), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(4) = Points.Add(P(3).Offset + (PointIncDist(0) * SideDirection), P(3).Elevation + PointIncElev(3), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(5) = Points.Add(P(4).Offset + (PointIncDist(3) * SideDirection), P(4).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(6) = Points.Add(P(5).Offset + (PointIncDist(0) * SideDirection), P(5).Elevation + PointIncElev(4), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(7) = Points.Add(P(6).Offset + (PointIncDist(4) * SideDirection), P(6).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(8) = Points.Add(P(7).Offset + (PointIncDist(0) * SideDirection), P(4).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(9) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(4).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    PL(0) = Links.Add(P(0), P(1), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(1) = Links.Add(P(1), P(2), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(2) = Links.Add(P(2), P(3), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(3) = Links.Add(P(3), P(4), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(4) = Links.Add(P(4), P(5), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(5) = Links.Add(P(5), P(6), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(6) = Links.Add(P(6), P(7), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(7) = Links.Add(P(7), P(8), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(8) = Links.Add(P(8), P(9), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(9) = Links.Add(P(9), P(0), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    S = Shapes.Add(PL, FDOTSAUtilities.FormatCodes(shapeCode, ","))
                End If
            Else '; Combination of F Shape and Lateral Sound Walls
                ' Eleven points and eleven links: the 56-twelfth combination profile with the same
                ' footing below it.
                Dim P(10) As Point
                Dim PL(10) As Link
                Dim S As Shape
                Dim PointIncDist(4) As Double
                ' Unlike the no-footing combination branch, the arrays keep their usual roles
                ' here. PointIncDist holds offsets and PointIncElev holds elevations.
                Dim PointIncElev(5) As Double
                If InsertionPoint = 0 Then '; Inside F Shape
                    PointIncDist(0) = 0.0
                    PointIncDist(1) = (8 + 1 / 2) / 12.0
                    PointIncDist(2) = (10.0 / 12.0)
                    PointIncDist(3) = 30.0 / 12.0
                    PointIncDist(4) = -(78 + 6.0 / 12.0) / 12.0

                    PointIncElev(0) = 0.0
                    PointIncElev(1) = 44 / 12.0
                    ' A 12-twelfth vertical step above the 44-twelfth slope. PointIncElev(3) then
                    ' drops the full 56 back to elevation 0 at P4.
                    PointIncElev(2) = (12.0 / 12.0)
                    PointIncElev(3) = -(56.0 / 12.0)
                    PointIncElev(4) = -(SubSurfaceBarrierDepth)
                    PointIncElev(5) = -(FootingDepth)
                    ' Depth 2, footing 1: P1 (0.708, 3.667), P2 (0.708, 4.667), P3 (1.542, 4.667),
                    ' P4 (1.542, 0), P5 (1.542, -2), P6 (4.042, -2), P7 (4.042, -3), P8 (-2.5,
                    ' -3), P9 (-2.5, -2), P10 (0, -2).
                    P(0) = Points.Add(PointIncDist(0), PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(1) = Points.Add(P(0).Offset + (PointIncDist(1) * SideDirection), P(0).Elevation + PointIncElev(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(2) = Points.Add(P(1).Offset + (PointIncDist(0) * SideDirection), P(1).Elevation + PointIncElev(2), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(3) = Points.Add(P(2).Offset + (PointIncDist(2) * SideDirection), P(2).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(4) = Points.Add(P(3).Offset + (PointIncDist(0) * SideDirection), P(3).Elevation + PointIncElev(3), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(5) = Points.Add(P(4).Offset + (PointIncDist(0) * SideDirection), P(4).Elevation + PointIncElev(4), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(6) = Points.Add(P(5).Offset + (PointIncDist(3) * SideDirection), P(5).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(7) = Points.Add(P(6).Offset + (PointIncDist(0) * SideDirection), P(6).Elevation + PointIncElev(5), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(8) = Points.Add(P(7).Offset + (PointIncDist(4) * SideDirection), P(7).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    ' P9 and P10 take P5's elevation, the footing top. This closes the outline up
                    ' the footing's near edge and back under the origin.
                    P(9) = Points.Add(P(8).Offset + (PointIncDist(0) * SideDirection), P(5).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(10) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(5).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    ' Four top-coded links run over the exposed profile from P0 to P4. The seven
                    ' bottom-coded links cover the buried body and the footing.
                    PL(0) = Links.Add(P(0), P(1), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(1) = Links.Add(P(1), P(2), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(2) = Links.Add(P(2), P(3), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(3) = Links.Add(P(3), P(4), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(4) = Links.Add(P(4), P(5), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(5) = Links.Add(P(5), P(6), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(6) = Links.Add(P(6), P(7), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(7) = Links.Add(P(7), P(8), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(8) = Links.Add(P(8), P(9), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(9) = Links.Add(P(9), P(10), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(10) = Links.Add(P(10), P(0), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    S = Shapes.Add(PL, FDOTSAUtilities.FormatCodes(shapeCode, ","))
                Else '; Outside F Shape
                    ' Outside layout: rise 56 at the origin, step 10 across, drop 12, then an
                    ' 8.5-wide slope down 44 to elevation 0. The footing steps are unchanged.
                    PointIncDist(0) = 0.0
                    PointIncDist(1) = 10.0 / 12.0
                    PointIncDist(2) = (8 + 1 / 2) / 12.0
                    PointIncDist(3) = 30.0 / 12.0
                    PointIncDist(4) = -(78 + 6.0 / 12.0) / 12.0

                    PointIncElev(0) = 0.0
                    PointIncElev(1) = (56 / 12.0)
                    PointIncElev(2) = -(12) / 12.0
                    PointIncElev(3) = -(44 / 12.0)
                    PointIncElev(4) = -(SubSurfaceBarrierDepth)
                    PointIncElev(5) = -(FootingDepth)
                    ' Depth 2, footing 1: P1 (0, 4.667), P2 (0.833, 4.667), P3 (0.833, 3.667), P4
                    ' (1.542, 0), P5 (1.542, -2). The footing points then match the inside layout.
                    P(0) = Points.Add(PointIncDist(0), PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(1) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(0).Elevation + PointIncElev(1), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(2) = Points.Add(P(1).Offset + (PointIncDist(1) * SideDirection), P(1).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(3) = Points.Add(P(2).Offset + (PointIncDist(0) * SideDirection), P(2).Elevation + PointIncElev(2), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(4) = Points.Add(P(3).Offset + (PointIncDist(2) * SideDirection), P(3).Elevation + PointIncElev(3), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(5) = Points.Add(P(4).Offset + (PointIncDist(0) * SideDirection), P(4).Elevation + PointIncElev(4), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(6) = Points.Add(P(5).Offset + (PointIncDist(3) * SideDirection), P(5).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(7) = Points.Add(P(6).Offset + (PointIncDist(0) * SideDirection), P(6).Elevation + PointIncElev(5), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(8) = Points.Add(P(7).Offset + (PointIncDist(4) * SideDirection), P(7).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(9) = Points.Add(P(8).Offset + (PointIncDist(0) * SideDirection), P(5).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    P(10) = Points.Add(P(0).Offset + (PointIncDist(0) * SideDirection), P(5).Elevation + PointIncElev(0), FDOTSAUtilities.FormatCodes(pointCode, ","))
                    ' Link codes split as in the inside layout: four top, seven bottom, closing at
                    ' P10→P0 before the single shape is added.
                    PL(0) = Links.Add(P(0), P(1), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(1) = Links.Add(P(1), P(2), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(2) = Links.Add(P(2), P(3), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(3) = Links.Add(P(3), P(4), FDOTSAUtilities.FormatCodes(topLinkCode, ","))
                    PL(4) = Links.Add(P(4), P(5), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(5) = Links.Add(P(5), P(6), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(6) = Links.Add(P(6), P(7), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(7) = Links.Add(P(7), P(8), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(8) = Links.Add(P(8), P(9), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(9) = Links.Add(P(9), P(10), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    PL(10) = Links.Add(P(10), P(0), FDOTSAUtilities.FormatCodes(bottomLinkCode, ","))
                    S = Shapes.Add(PL, FDOTSAUtilities.FormatCodes(shapeCode, ","))
                End If
            End If

        End If

    End Sub

   
End Class
