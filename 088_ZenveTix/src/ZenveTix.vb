' Builds a Civil 3D corridor subassembly cross-section made of four closed shapes: a roadway-coded
' block, a coping block, a slab block and a barrier outline, each with its own point, link and
' shape codes. GetInputParametersImplement registers the long, double and string parameters with
' their defaults. DrawImplement reads those parameters back by the same names, falling back to the
' constants and fields here on any read failure. It then places 17 points plus, in one case, one
' extra unlinked point, and joins them into closed link loops. InsertionLocation picks one of two
' layouts measured from different origins, and Side mirrors every offset.
Imports Autodesk.Civil.DatabaseServices
Imports ElsaNo
Imports ElsaNo.CodesSpecific
Imports ElsaNo.FDOTSAUtilities
Public Class ZenveTix
    Inherits SATemplate
    ''' <summary>
    ''' Side 0 keeps offsets positive, InsertionLocation 1 selects the layout whose origin is the
    ''' roadway edge, and BarrierHeight 1 selects the larger barrier and slab dimensions in
    ''' DrawImplement.
    ''' </summary>
    Const SideDefault As Integer = 0
    Const InsertionLocationDefault As Integer = 1
    Const BarrierHeightIndexDefault As Integer = 1
    ''' <summary>
    ''' Serves as the KeyDepth parameter default and is also used directly in the barrier point
    ''' heights, so it affects the drawing whatever KeyDepth is set to.
    ''' </summary>
    Const KeyDepthDefault As Double = 1.1041666666666667
    ''' <summary>
    ''' Serves as the WallCopingClearance parameter default and is also added directly to one coping
    ''' width in the second layout.
    ''' </summary>
    Const WallCopingClearanceDefault As Double = 0.041666666666666664
    ''' <summary>
    ''' Elevation change per unit of offset across the top slab; with a 6.375 width it gives a
    ''' 0.1275 drop.
    ''' </summary>
    Const LaneSlopeDefault As Double = -0.02
    ''' <summary>
    ''' Instance fields rather than constants because they come from Codes at run time; within each
    ''' component, the point, link and shape defaults all use that component's single code.
    ''' </summary>
    Dim CopingPointCodeDefault As String = Codes.CIPCoping.Code
    Dim CopingLinkCodeDefault As String = Codes.CIPCoping.Code
    Dim CopingShapeCodeDefault As String = Codes.CIPCoping.Code
    Dim BarrierPointCodeDefault As String = Codes.Barrier.Code
    Dim BarrierLinkCodeDefault As String = Codes.Barrier.Code
    Dim BarrierShapeCodeDefault As String = Codes.Barrier.Code
    Dim SlabPointCodeDefault As String = Codes.Slab.Code
    Dim SlabLinkCodeDefault As String = Codes.Slab.Code
    Dim SlabShapeCodeDefault As String = Codes.Slab.Code
    Dim RoadwayPointCodeDefault As String = Codes.Pave.Code
    Dim RoadwayLinkCodeDefault As String = Codes.Pave.Code
    Dim RoadwayShapeCodeDefault As String = Codes.Pave.Code
    ''' <summary>
    ''' Registers every input under a string key; DrawImplement reads the values back by the same
    ''' literal keys, so renaming one here without renaming it there leaves the drawing on its
    ''' default.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        ' The base class registers its parameters before these are added to the same collections.
        MyBase.GetInputParametersImplement(corridorState)
        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            .Add("InsertionLocation", InsertionLocationDefault)
            .Add("BarrierHeight", BarrierHeightIndexDefault)
        End With
        With corridorState.ParamsDouble
            .Add("AdjLaneSlope", LaneSlopeDefault)
            .Add("KeyDepth", KeyDepthDefault)
            .Add("WallCopingClearance", WallCopingClearanceDefault)
        End With
        With corridorState.ParamsString
            .Add("CopingPointCode", CopingPointCodeDefault)
            .Add("CopingLinkCode", CopingLinkCodeDefault)
            .Add("CopingShapeCode", CopingShapeCodeDefault)
            .Add("BarrierPointCode", BarrierPointCodeDefault)
            .Add("BarrierLinkCode", BarrierLinkCodeDefault)
            .Add("BarrierShapeCode", BarrierShapeCodeDefault)
            .Add("SlabPointCode", SlabPointCodeDefault)
            .Add("SlabLinkCode", SlabLinkCodeDefault)
            .Add("SlabShapeCode", SlabShapeCodeDefault)
            .Add("RoadwayPointCode", RoadwayPointCodeDefault)
            .Add("RoadwayLinkCode", RoadwayLinkCodeDefault)
            .Add("RoadwayShapeCode", RoadwayShapeCodeDefault)
        End With
    End Sub
    ''' <summary>
    ''' Reads every parameter, derives the section dimensions from BarrierHeight and Side, and emits
    ''' points first, then links that reference those points, then shapes built from the link
    ''' arrays.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        Dim points As PointCollection = corridorState.Points
        Dim links As LinkCollection = corridorState.Links
        Dim shapes As ShapeCollection = corridorState.Shapes
        ' Multiplies every horizontal step so the whole section can be mirrored about the
        ' insertion point; elevations are not multiplied.
        Dim sideMultiplier As Integer = 1
        ' Starting barrier rise of 32/12 (about 2.6667), replaced by 3.5 when BarrierHeight is
        ' nonzero; it sets the height of the barrier top above its base point.
        Dim barrier33Dimension As Double = 32 / 12

        ' The With blocks are nested, so each unqualified .Value call reads from the innermost
        ' collection: ParamsLong here, ParamsDouble and ParamsString further in.
        With corridorState.ParamsLong
            Dim side As Long
            ' Each read is wrapped in Try so that any exception from the lookup makes the value
            ' fall back to its default, and drawing continues.
            Try
                side = .Value("Side")
            Catch
                side = SideDefault
            End Try
            Dim insertionLocation As Long
            Try
                insertionLocation = .Value("InsertionLocation")
            Catch ex As Exception
                insertionLocation = InsertionLocationDefault
            End Try
            ' Declared as Integer although it is read from ParamsLong; only zero versus nonzero
            ' matters in the code below.
            Dim barrierHeight As Integer
            Try
                barrierHeight = .Value("BarrierHeight")
            Catch ex As Exception
                barrierHeight = BarrierHeightIndexDefault
            End Try
            With corridorState.ParamsDouble
                Dim laneSlope As Double
                Try
                    laneSlope = .Value("AdjLaneSlope")
                Catch
                    laneSlope = LaneSlopeDefault
                End Try
                Dim wallCopingClearance As Double
                Try
                    wallCopingClearance = .Value("WallCopingClearance")
                Catch ex As Exception
                    wallCopingClearance = WallCopingClearanceDefault
                End Try
                Dim keyDepth As Double
                Try
                    keyDepth = .Value("KeyDepth")
                Catch ex As Exception
                    keyDepth = KeyDepthDefault
                End Try
                ' Each code string read here is passed through FormatCodes with a comma separator
                ' when points, links and shapes are added; points that belong to two or three
                ' components get the codes joined with commas.
                With corridorState.ParamsString
                    Dim copingPointCode As String
                    Try
                        copingPointCode = .Value("CopingPointCode")
                    Catch
                        copingPointCode = CopingPointCodeDefault
                    End Try
                    Dim copingLinkCode As String
                    Try
                        copingLinkCode = .Value("CopingLinkCode")
                    Catch
                        copingLinkCode = CopingLinkCodeDefault
                    End Try
                    Dim copingShapeCode As String
                    Try
                        copingShapeCode = .Value("CopingShapeCode")
                    Catch
                        copingShapeCode = CopingShapeCodeDefault
                    End Try
                    Dim barrierPointCode As String
                    Try
                        barrierPointCode = .Value("BarrierPointCode")
                    Catch
                        barrierPointCode = BarrierPointCodeDefault
                    End Try
                    Dim barrierLinkCode As String
                    Try
                        barrierLinkCode = .Value("BarrierLinkCode")
                    Catch
                        barrierLinkCode = BarrierLinkCodeDefault
                    End Try
                    Dim barrierShapeCode As String
                    Try
                        barrierShapeCode = .Value("BarrierShapeCode")
                    Catch
                        barrierShapeCode = BarrierShapeCodeDefault
                    End Try
                    Dim slabPointCode As String
                    Try
                        slabPointCode = .Value("SlabPointCode")
                    Catch
                        slabPointCode = SlabPointCodeDefault
                    End Try
                    Dim slabLinkCode As String
                    Try
                        slabLinkCode = .Value("SlabLinkCode")
                    Catch
                        slabLinkCode = SlabLinkCodeDefault
                    End Try
                    Dim slabShapeCode As String
                    Try
                        slabShapeCode = .Value("SlabShapeCode")
                    Catch
                        slabShapeCode = SlabShapeCodeDefault
                    End Try
                    Dim roadwayPointCode As String
                    Try
                        roadwayPointCode = .Value("RoadwayPointCode")
                    Catch
                        roadwayPointCode = RoadwayPointCodeDefault
                    End Try
                    Dim roadwayLinkCode As String
                    Try
                        roadwayLinkCode = .Value("RoadwayLinkCode")
                    Catch
                        roadwayLinkCode = RoadwayLinkCodeDefault
                    End Try
                    Dim roadwayShapeCode As String
                    Try
                        roadwayShapeCode = .Value("RoadwayShapeCode")
                    Catch
                        roadwayShapeCode = RoadwayShapeCodeDefault
                    End Try

                    ' Only Side = 1 mirrors; any other stored value, including 2, draws on the
                    ' positive side.
                    If side = 1 Then
                        sideMultiplier = -1
                    End If
                    ' These values apply when BarrierHeight is 0; any nonzero index switches to
                    ' the larger set below.
                    Dim slabHeight As Double = 0.8958333333333334
                    Dim topSlabWidth As Double = 6.375
                    If barrierHeight <> 0 Then
                        barrier33Dimension = 3.5
                        slabHeight = 1.0208333333333333
                        topSlabWidth = 6.583333333333333
                    End If
                    ' Derived from slabHeight, so it follows BarrierHeight: 0.8958 + 0.6042 = 1.5
                    ' by default, and 1.0208 + 0.6042 = 1.625 when BarrierHeight is nonzero.
                    Dim wallThickness As Double = slabHeight + 0.6041666666666666
                    Dim reinforcementClearance As Double = 0.4583333333333333
                    ' VB bounds are upper indices, so these hold 17 points, 6 coping links, 8
                    ' barrier links and 4 links for each of the other two shapes.
                    Dim slabPoints(16) As Point
                    Dim slabCuLinks(5) As Link
                    Dim slabBarrierLinks(7) As Link
                    Dim slabRoadwayLinks(3) As Link
                    Dim slabSsrLinks(3) As Link
                    ' A nonzero InsertionLocation anchors the section at the roadway edge (point 0
                    ' at 0,0) and builds outward; zero anchors it near the wall corner and builds
                    ' the roadway back toward the insertion point.
                    If insertionLocation <> 0 Then
                        slabPoints(0) = points.Add(0, 0, FormatCodes(roadwayPointCode, ","))
                        ' Example with defaults (Side 0, BarrierHeight 1, slope -0.02): offset
                        ' 6.5833, elevation -0.02 × 6.5833 = -0.1317; this point is shared by the
                        ' roadway, coping and barrier shapes.
                        slabPoints(1) = points.Add(slabPoints(0).Offset + (topSlabWidth * sideMultiplier), slabPoints(0).Elevation + (laneSlope * topSlabWidth), FormatCodes(roadwayPointCode & "," & barrierPointCode & "," & copingPointCode, ","))
                        slabPoints(2) = points.Add(slabPoints(1).Offset, slabPoints(1).Elevation - 0.25, FormatCodes(slabPointCode & "," & copingPointCode, ","))
                        ' Points 3 and 4 sit below the origin at -0.5 and -1.5, giving the roadway
                        ' block a 0.5 depth and the slab a further 1.0.
                        slabPoints(3) = points.Add(slabPoints(0).Offset, slabPoints(0).Elevation - 0.5, FormatCodes(slabPointCode, ","))
                        slabPoints(4) = points.Add(slabPoints(3).Offset, slabPoints(3).Elevation - 1, FormatCodes(slabPointCode, ","))
                        ' The elevation is taken from point 2 rather than point 4, so the slab
                        ' bottom keeps the same slope as the top: with defaults, -0.3817 - 1 =
                        ' -1.3817 at offset 6.5833.
                        slabPoints(5) = points.Add(slabPoints(4).Offset + (topSlabWidth * sideMultiplier), slabPoints(2).Elevation - 1, FormatCodes(slabPointCode & "," & copingPointCode, ","))
                        ' With defaults, the offset is 6.5833 + (1.625 - 0.1875) = 8.0208, at the
                        ' slab-bottom elevation -1.3817.
                        slabPoints(6) = points.Add(slabPoints(1).Offset + ((wallThickness - 0.1875) * sideMultiplier), slabPoints(5).Elevation, FormatCodes(copingPointCode, ","))
                        ' The key drops by the KeyDepth parameter: -1.3817 - 1.1042 = -2.4858 with
                        ' defaults; points 7 and 8 form the 0.5-wide bottom of the key.
                        slabPoints(7) = points.Add(slabPoints(6).Offset, slabPoints(6).Elevation - keyDepth, FormatCodes(copingPointCode, ","))
                        slabPoints(8) = points.Add(slabPoints(7).Offset + (0.5 * sideMultiplier), slabPoints(7).Elevation, FormatCodes(copingPointCode, ","))
                        slabPoints(9) = points.Add(slabPoints(8).Offset, slabPoints(1).Elevation, FormatCodes(copingPointCode, ","))
                        slabPoints(10) = points.Add(slabPoints(9).Offset - ((1.75 / 12) * sideMultiplier), slabPoints(9).Elevation, FormatCodes(copingPointCode & "," & barrierPointCode, ","))
                        ' The height uses the KeyDepthDefault constant, not the keyDepth variable.
                        ' With defaults it is -0.1317 + 3.5 - 1.1042 = 2.2642 at offset 8.375.
                        slabPoints(11) = points.Add(slabPoints(10).Offset, slabPoints(1).Elevation + barrier33Dimension - KeyDepthDefault, FormatCodes(barrierPointCode, ","))
                        slabPoints(12) = points.Add(slabPoints(11).Offset + ((1.25 / 12) * sideMultiplier), slabPoints(1).Elevation + barrier33Dimension - 1, FormatCodes(barrierPointCode, ","))
                        slabPoints(13) = points.Add(slabPoints(12).Offset, slabPoints(1).Elevation + barrier33Dimension, FormatCodes(barrierPointCode, ","))
                        ' Steps back toward the roadway by slabHeight; with defaults, 8.4792 -
                        ' 1.0208 = 7.4583 at the barrier top, elevation 3.3683.
                        slabPoints(14) = points.Add(slabPoints(13).Offset - (slabHeight * sideMultiplier), slabPoints(13).Elevation, FormatCodes(barrierPointCode, ","))
                        slabPoints(15) = points.Add(slabPoints(1).Offset + ((5 / 12) * sideMultiplier), slabPoints(1).Elevation + 0.25 + (7 / 12), FormatCodes(barrierPointCode, ","))
                        slabPoints(16) = points.Add(slabPoints(1).Offset, slabPoints(1).Elevation + 0.25, FormatCodes(barrierPointCode & "," & copingPointCode, ","))
                        ' The result is not stored, and no link uses this point; with defaults it
                        ' lies at 7.9792, -1.4233, offset from point 6 by the clearance both
                        ' horizontally and vertically.
                        points.Add(slabPoints(6).Offset - (wallCopingClearance * sideMultiplier), slabPoints(6).Elevation - wallCopingClearance, String.Empty)
                        ' Each link array is a loop that ends on the point it started from (here
                        ' 0-1-2-3-0), and shapes.Add receives the whole array, so the link order
                        ' must trace the outline.
                        slabSsrLinks(0) = links.Add(slabPoints(0), slabPoints(1), FormatCodes(roadwayLinkCode, ","))
                        slabSsrLinks(1) = links.Add(slabPoints(1), slabPoints(2), FormatCodes(roadwayLinkCode, ","))
                        slabSsrLinks(2) = links.Add(slabPoints(2), slabPoints(3), FormatCodes(roadwayLinkCode, ","))
                        slabSsrLinks(3) = links.Add(slabPoints(3), slabPoints(0), FormatCodes(roadwayLinkCode, ","))
                        Dim slabSsrShape As Shape = shapes.Add(slabSsrLinks, FormatCodes(roadwayShapeCode, ","))
                        ' The coping loop runs along the top to point 9, down the wall face and
                        ' key (8, 7, 6), back along the slab bottom to point 5, and up to point 1.
                        slabCuLinks(0) = links.Add(slabPoints(1), slabPoints(9), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(1) = links.Add(slabPoints(9), slabPoints(8), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(2) = links.Add(slabPoints(8), slabPoints(7), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(3) = links.Add(slabPoints(7), slabPoints(6), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(4) = links.Add(slabPoints(6), slabPoints(5), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(5) = links.Add(slabPoints(5), slabPoints(1), FormatCodes(copingLinkCode, ","))
                        Dim slabCuShape As Shape = shapes.Add(slabCuLinks, FormatCodes(copingShapeCode, ","))
                        ' The slab loop reuses points 2, 3 and 5 from the roadway and coping
                        ' loops, so adjacent shapes share edges rather than duplicate vertices.
                        slabRoadwayLinks(0) = links.Add(slabPoints(2), slabPoints(5), FormatCodes(slabLinkCode, ","))
                        slabRoadwayLinks(1) = links.Add(slabPoints(5), slabPoints(4), FormatCodes(slabLinkCode, ","))
                        slabRoadwayLinks(2) = links.Add(slabPoints(4), slabPoints(3), FormatCodes(slabLinkCode, ","))
                        slabRoadwayLinks(3) = links.Add(slabPoints(3), slabPoints(2), FormatCodes(slabLinkCode, ","))
                        Dim slabRoadwayShape As Shape = shapes.Add(slabRoadwayLinks, FormatCodes(slabShapeCode, ","))
                        ' The barrier outline rises from point 1 through points 10 to 14 and
                        ' returns through points 15 and 16, both placed on the vertical through or
                        ' just beyond point 1.
                        slabBarrierLinks(0) = links.Add(slabPoints(1), slabPoints(10), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(1) = links.Add(slabPoints(10), slabPoints(11), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(2) = links.Add(slabPoints(11), slabPoints(12), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(3) = links.Add(slabPoints(12), slabPoints(13), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(4) = links.Add(slabPoints(13), slabPoints(14), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(5) = links.Add(slabPoints(14), slabPoints(15), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(6) = links.Add(slabPoints(15), slabPoints(16), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(7) = links.Add(slabPoints(16), slabPoints(1), FormatCodes(barrierLinkCode, ","))
                        Dim slabBarrierShape As Shape = shapes.Add(slabBarrierLinks, FormatCodes(barrierShapeCode, ","))
                    Else
                        ' The origin is moved by the clearance in both directions, so the section
                        ' starts at (0.0417, 0.0417) for Side 0 with the default clearance.
                        slabPoints(0) = points.Add(wallCopingClearance * sideMultiplier, wallCopingClearance, FormatCodes(copingPointCode, ","))
                        ' Steps inward by wallThickness - 0.5: with defaults, 0.0417 - 1.125 =
                        ' -1.0833.
                        slabPoints(1) = points.Add(slabPoints(0).Offset - (((wallThickness) - 1 / 2) * sideMultiplier), slabPoints(0).Elevation, FormatCodes(copingPointCode, ","))
                        slabPoints(2) = points.Add(slabPoints(1).Offset, slabPoints(1).Elevation + 1, FormatCodes(copingPointCode, ","))
                        slabPoints(3) = points.Add(slabPoints(2).Offset, slabPoints(2).Elevation + 0.25, FormatCodes(copingPointCode, ","))
                        ' The width adds the WallCopingClearanceDefault constant, not the
                        ' wallCopingClearance variable. With defaults, -1.0833 + 1.6667 = 0.5833.
                        slabPoints(4) = points.Add(slabPoints(3).Offset + (((wallThickness) + WallCopingClearanceDefault) * sideMultiplier), slabPoints(3).Elevation, FormatCodes(copingPointCode, ","))
                        ' The key bottom is measured from point 0, not point 4: 0.0417 - 1.1042 =
                        ' -1.0625 with defaults, and point 6 closes it back under point 0.
                        slabPoints(5) = points.Add(slabPoints(4).Offset, slabPoints(0).Elevation - keyDepth, FormatCodes(copingPointCode, ","))
                        slabPoints(6) = points.Add(slabPoints(0).Offset, slabPoints(5).Elevation, FormatCodes(copingPointCode, ","))
                        ' Going toward the insertion point, the elevation subtracts slope × width,
                        ' so a -0.02 slope raises the far end: 1.2917 + 0.1317 = 1.4233 at offset
                        ' -7.6667 with defaults.
                        slabPoints(7) = points.Add(slabPoints(3).Offset - (topSlabWidth * sideMultiplier), slabPoints(3).Elevation - (topSlabWidth * laneSlope), FormatCodes(roadwayPointCode, ","))
                        slabPoints(8) = points.Add(slabPoints(7).Offset, slabPoints(7).Elevation - 0.5, FormatCodes(roadwayPointCode, ","))
                        slabPoints(9) = points.Add(slabPoints(8).Offset, slabPoints(8).Elevation - 1, FormatCodes(slabPointCode, ","))
                        slabPoints(10) = points.Add(slabPoints(3).Offset, slabPoints(3).Elevation + 0.25, FormatCodes(barrierPointCode, ","))
                        slabPoints(11) = points.Add(slabPoints(10).Offset + ((5 / 12) * sideMultiplier), slabPoints(10).Elevation + (7 / 12), FormatCodes(barrierPointCode, ","))
                        ' The barrier top is measured from point 3, not from point 11: 1.2917 +
                        ' 3.5 = 4.7917 with defaults, at offset -0.6667 + 0.1875 = -0.4792.
                        slabPoints(12) = points.Add(slabPoints(11).Offset + ((2.25 / 12) * sideMultiplier), slabPoints(3).Elevation + barrier33Dimension, FormatCodes(barrierPointCode, ","))
                        slabPoints(13) = points.Add(slabPoints(12).Offset + (slabHeight * sideMultiplier), slabPoints(12).Elevation, FormatCodes(barrierPointCode, ","))
                        slabPoints(14) = points.Add(slabPoints(13).Offset, slabPoints(13).Elevation - 1, FormatCodes(barrierPointCode, ","))
                        ' Steps 1.25/12 back and down together, a 45-degree chamfer, ending at
                        ' 0.4375, 3.6875 with defaults.
                        slabPoints(15) = points.Add(slabPoints(14).Offset - ((1.25 / 12) * sideMultiplier), slabPoints(14).Elevation - (1.25 / 12), FormatCodes(barrierPointCode, ","))
                        ' Drops straight to the elevation of point 4 so the barrier's back face
                        ' meets the coping top.
                        slabPoints(16) = points.Add(slabPoints(15).Offset, slabPoints(4).Elevation, FormatCodes(barrierPointCode, ","))
                        ' In this layout, the roadway-coded block spans from the far edge (points
                        ' 7 and 8) back to the wall side (points 3 and 2).
                        slabSsrLinks(0) = links.Add(slabPoints(7), slabPoints(3), FormatCodes(roadwayLinkCode, ","))
                        slabSsrLinks(1) = links.Add(slabPoints(3), slabPoints(2), FormatCodes(roadwayLinkCode, ","))
                        slabSsrLinks(2) = links.Add(slabPoints(2), slabPoints(8), FormatCodes(roadwayLinkCode, ","))
                        slabSsrLinks(3) = links.Add(slabPoints(8), slabPoints(7), FormatCodes(roadwayLinkCode, ","))
                        Dim slabSsrShape As Shape = shapes.Add(slabSsrLinks, FormatCodes(roadwayShapeCode, ","))
                        slabCuLinks(0) = links.Add(slabPoints(0), slabPoints(1), FormatCodes(copingLinkCode, ","))
                        ' The link jumps from point 1 to point 3, so point 2 is not a vertex of
                        ' the coping shape even though it lies on that edge.
                        slabCuLinks(1) = links.Add(slabPoints(1), slabPoints(3), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(2) = links.Add(slabPoints(3), slabPoints(4), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(3) = links.Add(slabPoints(4), slabPoints(5), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(4) = links.Add(slabPoints(5), slabPoints(6), FormatCodes(copingLinkCode, ","))
                        slabCuLinks(5) = links.Add(slabPoints(6), slabPoints(0), FormatCodes(copingLinkCode, ","))
                        Dim slabCuShape As Shape = shapes.Add(slabCuLinks, FormatCodes(copingShapeCode, ","))
                        ' The slab loop runs out to the far end at point 9, up to 8, back along
                        ' the roadway bottom to 2 and down to 1.
                        slabRoadwayLinks(0) = links.Add(slabPoints(1), slabPoints(9), FormatCodes(slabLinkCode, ","))
                        slabRoadwayLinks(1) = links.Add(slabPoints(9), slabPoints(8), FormatCodes(slabLinkCode, ","))
                        slabRoadwayLinks(2) = links.Add(slabPoints(8), slabPoints(2), FormatCodes(slabLinkCode, ","))
                        slabRoadwayLinks(3) = links.Add(slabPoints(2), slabPoints(1), FormatCodes(slabLinkCode, ","))
                        Dim slabRoadwayShape As Shape = shapes.Add(slabRoadwayLinks, FormatCodes(slabShapeCode, ","))
                        ' The barrier loop starts and ends at point 3, the coping top corner,
                        ' instead of point 1 as in the other layout.
                        slabBarrierLinks(0) = links.Add(slabPoints(3), slabPoints(10), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(1) = links.Add(slabPoints(10), slabPoints(11), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(2) = links.Add(slabPoints(11), slabPoints(12), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(3) = links.Add(slabPoints(12), slabPoints(13), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(4) = links.Add(slabPoints(13), slabPoints(14), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(5) = links.Add(slabPoints(14), slabPoints(15), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(6) = links.Add(slabPoints(15), slabPoints(16), FormatCodes(barrierLinkCode, ","))
                        slabBarrierLinks(7) = links.Add(slabPoints(16), slabPoints(3), FormatCodes(barrierLinkCode, ","))
                        Dim slabBarrierShape As Shape = shapes.Add(slabBarrierLinks, FormatCodes(barrierShapeCode, ","))
                    End If
                End With
            End With
        End With
    End Sub
End Class
