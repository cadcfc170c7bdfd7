' Builds a corridor cross-section of a concrete slab carrying a gutter and a raised barrier
' profile, drawn as one closed shape. GetInputParametersImplement registers the side, insertion
' point, bike-lane flag, slab width choice, slope and code parameters. DrawImplement reads them
' back by the same names and falls back to the class defaults whenever a read throws. The slab
' width, less the gutter and barrier widths, sets the flat run behind the barrier, and a slab too
' narrow for both records a sliver error and draws nothing. Otherwise eleven points are laid out
' from the origin in one of two orders, joined into a ring of eleven links, and the ring becomes
' one shape.
Imports Autodesk.Civil.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports ElsaNo
Imports ElsaNo.FDOTSAUtilities
Imports ElsaNo.CodesSpecific
Public Class DalneVo
    Inherits SATemplate

#Region "Defaults"

    ''' <summary>
    ''' Side 0 draws to the right, and any value other than 1 does the same.
    ''' </summary>
    Const SideDefault As Integer = 0
    Const InsertionPointDefault As Integer = 0
    Const HasBikeLaneDefault As Integer = 0
    ''' <summary>
    ''' Index 3 maps to a 6.0 slab in the width table in DrawImplement, matching
    ''' CustomSlabWidthDefault.
    ''' </summary>
    Const SlabWidthIndexDefault As Integer = 3
    Const SlopeDefault As Double = 0.02
    Const CustomSlabWidthDefault As Double = 6.0
    ''' <summary>
    ''' These are fields rather than constants because they are built from Codes values when the
    ''' object is created.
    ''' </summary>
    Dim TopLinkCodeDefault As String = Codes.Barrier.Code & "," & Codes.Top.Code
    Dim BottomLinkCodeDefault As String = Codes.Datum.Code
    Dim BarrierShapeCodeDefault As String = Codes.Barrier.Code
    ''' <summary>
    ''' Not registered as a parameter, so the two vertical end links always carry this code alone.
    ''' </summary>
    Dim BarrierCodeDefault As String = Codes.Barrier.Code
    ''' <summary>
    ''' Every point in both layouts gets this same code.
    ''' </summary>
    Dim pointCode As String = Codes.Barrier.Code

#End Region

#Region "Additional constants"

    ''' <summary>
    ''' Gutter width with a bike lane; without one, DrawImplement uses 2.5.
    ''' </summary>
    Const GutterWidth As Double = 1.5
    ''' <summary>
    ''' Equals the three horizontal barrier-profile steps added up: 0.41666… + 0.1875 + 0.64583… =
    ''' 1.25.
    ''' </summary>
    Const BarrierWidth As Double = 1.25
    Const slabDepth As Double = 1.0

#End Region

#Region "Input Parameters"

    ''' <summary>
    ''' Registers each parameter under the exact name DrawImplement reads, so renaming one here and
    ''' not there silently falls back to the default. The base call runs first so its parameters are
    ''' registered too.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)

        MyBase.GetInputParametersImplement(corridorState)

        Dim paramD As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramL As ParamLongCollection = corridorState.ParamsLong
        Dim paramS As ParamStringCollection = corridorState.ParamsString

        paramL.Add("Side", SideDefault)
        paramL.Add("InsertionPoint", InsertionPointDefault)
        paramL.Add("HasBikeLane", HasBikeLaneDefault)
        paramL.Add("SlabWidthIndex", SlabWidthIndexDefault)
        paramD.Add("Slope", SlopeDefault)
        paramD.Add("CustomSlabWidth", CustomSlabWidthDefault)
        paramS.Add("TopLinkCode", TopLinkCodeDefault)
        paramS.Add("BottomLinkCode", BottomLinkCodeDefault)
        paramS.Add("BarrierShapeCode", BarrierShapeCodeDefault)

    End Sub

#End Region

#Region "Draw"

    Protected Overrides Sub DrawImplement(corridorState As CorridorState)

        Dim transMan As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager

        Dim paramL As ParamLongCollection = corridorState.ParamsLong
        Dim paramD As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramS As ParamStringCollection = corridorState.ParamsString

        ' Each read below is wrapped the same way: a missing or unreadable parameter leaves the
        ' default in place rather than stopping the draw.
        Dim side As Long
        Try
            side = paramL.Value("Side")
        Catch ex As Exception
            side = SideDefault
        End Try

        ' Determine side multiplier
        'Right
        Dim direction As Double = 1.0
        If side = 1 Then ' left
            direction = -1.0
        End If

        Dim insertionPoint As Long
        Try
            insertionPoint = paramL.Value("InsertionPoint")
        Catch ex As Exception
            insertionPoint = InsertionPointDefault
        End Try

        Dim hasBikeLane As Long
        Try
            hasBikeLane = paramL.Value("HasBikeLane")
        Catch ex As Exception
            hasBikeLane = HasBikeLaneDefault
        End Try

        Dim slope As Double
        Try
            slope = paramD.Value("Slope")
        Catch ex As Exception
            slope = SlopeDefault
        End Try

        Dim slabWidthIndex As Long
        Try
            slabWidthIndex = paramL.Value("SlabWidthIndex")
        Catch ex As Exception
            slabWidthIndex = SlabWidthIndexDefault
        End Try

        ' If this read fails, customSlabWidth stays 0, so index 0 then yields a zero slab width.
        Dim customSlabWidth As Double
        Try
            customSlabWidth = paramD.Value("CustomSlabWidth")
        Catch ex As Exception
            ' not defined
        End Try

        Dim topLinkCode As String
        Try
            topLinkCode = paramS.Value("TopLinkCode") & "," & TopLinkCodeDefault
        Catch ex As Exception
            topLinkCode = TopLinkCodeDefault
        End Try

        Dim bottomLinkCode As String
        Try
            bottomLinkCode = paramS.Value("BottomLinkCode")
        Catch ex As Exception
            bottomLinkCode = BottomLinkCodeDefault
        End Try

        Dim barrierShapeCode As String
        Try
            barrierShapeCode = paramS.Value("BarrierShapeCode")
        Catch ex As Exception
            barrierShapeCode = BarrierShapeCodeDefault
        End Try

        ' Index 0 takes the custom width, and 1 through 7 pick fixed widths. Any other index
        ' leaves slabWidth at 0, which always trips the sliver check below.
        Dim slabWidth As Double
        If slabWidthIndex = 0 Then
            slabWidth = customSlabWidth
        Else
            Select Case slabWidthIndex
                Case 1
                    slabWidth = 4.75
                Case 2
                    slabWidth = 5.5
                Case 3
                    slabWidth = 6.0
                Case 4
                    slabWidth = 6.5
                Case 5
                    slabWidth = 7.0
                Case 6
                    slabWidth = 8.0
                Case 7
                    slabWidth = 4.0
            End Select
        End If
        Dim actualGutterWidth As Double = 2.5
        If hasBikeLane = 1 Then
            actualGutterWidth = GutterWidth
        End If
        ' Flat slab run behind the barrier. With the defaults, 6.0 − 2.5 − 1.25 = 2.25; with a
        ' bike lane, 6.0 − 1.5 − 1.25 = 3.25.
        Dim gutterBarrierWidth As Double = slabWidth - actualGutterWidth - BarrierWidth
        ' VB bounds are inclusive, so point and link each hold eleven entries, 0 through 10, and
        ' every one is filled before the shape is built.
        Dim point(10) As Autodesk.Civil.DatabaseServices.Point

        Dim pointCollection As PointCollection = corridorState.Points
        Dim link(10) As Autodesk.Civil.DatabaseServices.Link
        Dim linkCollection As LinkCollection = corridorState.Links
        Dim shapeCollection As ShapeCollection = corridorState.Shapes

        ' Equality passes and gives a zero-length slab run with coincident points.
        If slabWidth < actualGutterWidth + BarrierWidth Then
            RecordError(CType(corridorState, CorridorState), CType(VLAStatusCodes.SliverFailure, CorridorError),
                       "Slab Width is less than the width of the gutter and barrier", corridorState.CurrentSubassemblyName)
        Else

            ' Starts at the gutter edge and walks outward through gutter, barrier and slab. With
            ' the defaults on the right side, the points run (0,0), (2.5,0.05), (2.5,0.3),
            ' (2.917,0.883), (3.104,2.717), (3.75,2.717), (3.75,0.05), (6.0,0.05), (6.0,−0.95),
            ' (2.5,−0.95), (0,−1.0).
            If insertionPoint = 0 Then
                point(0) = pointCollection.Add(0.0, 0.0, FormatCodes(pointCode, ","))
                point(1) = pointCollection.Add(point(0).Offset + (actualGutterWidth * direction), point(0).Elevation + (slope * actualGutterWidth), FormatCodes(pointCode, ","))
                point(2) = pointCollection.Add(point(1).Offset, point(1).Elevation + 0.25, FormatCodes(pointCode, ","))
                ' The three rises 0.25 + 0.58333… + 1.83333… total 2.66666…, so point(6) drops
                ' back to point(1)'s elevation.
                point(3) = pointCollection.Add(point(2).Offset + (0.41666666666666669 * direction), point(2).Elevation + 0.58333333333333337, FormatCodes(pointCode, ","))
                point(4) = pointCollection.Add(point(3).Offset + (0.1875 * direction), point(3).Elevation + 1.8333333333333333, FormatCodes(pointCode, ","))
                point(5) = pointCollection.Add(point(4).Offset + (0.64583333333333337 * direction), point(4).Elevation, FormatCodes(pointCode, ","))
                point(6) = pointCollection.Add(point(5).Offset, point(5).Elevation - 2.6666666666666665, FormatCodes(pointCode, ","))
                point(7) = pointCollection.Add(point(6).Offset + (gutterBarrierWidth * direction), point(6).Elevation, FormatCodes(pointCode, ","))
                point(8) = pointCollection.Add(point(7).Offset, point(7).Elevation - slabDepth, FormatCodes(pointCode, ","))
                ' Shares point(1)'s offset so the bottom steps directly under the gutter's outer
                ' edge.
                point(9) = pointCollection.Add(point(1).Offset, point(8).Elevation, FormatCodes(pointCode, ","))

                ' With a rising gutter, the bottom under the origin sits a full slabDepth below
                ' it. Otherwise it stays level with point(9), which is already slabDepth below the
                ' lower gutter end.
                If slope > 0 Then
                    point(10) = pointCollection.Add(point(0).Offset, point(0).Elevation - slabDepth, FormatCodes(pointCode, ","))
                Else
                    point(10) = pointCollection.Add(point(0).Offset, point(9).Elevation, FormatCodes(pointCode, ","))
                End If

            Else

                ' Mirror order: starts at the far slab edge and walks through slab, barrier and
                ' gutter. With the defaults, point(1) is (2.25,0), point(6) is (3.5,0) and
                ' point(7) is (6.0,0.05).
                point(0) = pointCollection.Add(0.0, 0.0, FormatCodes(pointCode, ","))
                point(1) = pointCollection.Add(point(0).Offset + (gutterBarrierWidth * direction), point(0).Elevation, FormatCodes(pointCode, ","))
                point(2) = pointCollection.Add(point(1).Offset, point(1).Elevation + 2.6666666666666665, FormatCodes(pointCode, ","))
                point(3) = pointCollection.Add(point(2).Offset + (0.64583333333333337 * direction), point(2).Elevation, FormatCodes(pointCode, ","))
                point(4) = pointCollection.Add(point(3).Offset + (0.1875 * direction), point(3).Elevation - 1.8333333333333333, FormatCodes(pointCode, ","))
                point(5) = pointCollection.Add(point(4).Offset + (0.41666666666666669 * direction), point(4).Elevation - 0.58333333333333337, FormatCodes(pointCode, ","))
                point(6) = pointCollection.Add(point(5).Offset, point(5).Elevation - 0.25, FormatCodes(pointCode, ","))
                ' The gutter is the last segment here, so slope applies at the far end instead of
                ' at the origin.
                point(7) = pointCollection.Add(point(6).Offset + (actualGutterWidth * direction), point(6).Elevation + (slope * actualGutterWidth), FormatCodes(pointCode, ","))

                ' Picks whichever of point(0) and point(7) is lower, when slope is nonzero, so the
                ' slab keeps at least slabDepth under both ends.
                If slope > 0 Then
                    point(8) = pointCollection.Add(point(7).Offset, point(0).Elevation - slabDepth, FormatCodes(pointCode, ","))
                Else
                    point(8) = pointCollection.Add(point(7).Offset, point(7).Elevation - slabDepth, FormatCodes(pointCode, ","))
                End If

                point(9) = pointCollection.Add(point(6).Offset, point(6).Elevation - slabDepth, FormatCodes(pointCode, ","))
                point(10) = pointCollection.Add(point(0).Offset, point(9).Elevation, FormatCodes(pointCode, ","))

            End If

            ' Links 0 to 6 trace the top surface and barrier face. Each code string joins the user
            ' code and the default with commas before FormatCodes splits it on ",".
            link(0) = linkCollection.Add(CType(point(0), IPoint), CType(point(1), IPoint), FormatCodes(topLinkCode & "," & TopLinkCodeDefault, ","))
            link(1) = linkCollection.Add(CType(point(1), IPoint), CType(point(2), IPoint), FormatCodes(topLinkCode & "," & TopLinkCodeDefault, ","))
            link(2) = linkCollection.Add(CType(point(2), IPoint), CType(point(3), IPoint), FormatCodes(topLinkCode & "," & TopLinkCodeDefault, ","))
            link(3) = linkCollection.Add(CType(point(3), IPoint), CType(point(4), IPoint), FormatCodes(topLinkCode & "," & TopLinkCodeDefault, ","))
            link(4) = linkCollection.Add(CType(point(4), IPoint), CType(point(5), IPoint), FormatCodes(topLinkCode & "," & TopLinkCodeDefault, ","))
            link(5) = linkCollection.Add(CType(point(5), IPoint), CType(point(6), IPoint), FormatCodes(topLinkCode & "," & TopLinkCodeDefault, ","))
            link(6) = linkCollection.Add(CType(point(6), IPoint), CType(point(7), IPoint), FormatCodes(topLinkCode & "," & TopLinkCodeDefault, ","))
            ' Link 7 and link 10 are the vertical slab ends; links 8 and 9 form the bottom.
            link(7) = linkCollection.Add(CType(point(7), IPoint), CType(point(8), IPoint), FormatCodes(BarrierCodeDefault, ","))
            link(8) = linkCollection.Add(CType(point(8), IPoint), CType(point(9), IPoint), FormatCodes(bottomLinkCode & "," & BottomLinkCodeDefault, ","))
            link(9) = linkCollection.Add(CType(point(9), IPoint), CType(point(10), IPoint), FormatCodes(bottomLinkCode & "," & BottomLinkCodeDefault, ","))
            link(10) = linkCollection.Add(CType(point(10), IPoint), CType(point(0), IPoint), FormatCodes(BarrierCodeDefault, ","))

            ' Passes the whole link array, so the links must stay in ring order from point(0) back
            ' to point(0) for the shape to close.
            Dim shape As Autodesk.Civil.DatabaseServices.Shape = shapeCollection.Add(link, FormatCodes(barrierShapeCode & "," & BarrierShapeCodeDefault, ","))

        End If

    End Sub

#End Region

End Class
