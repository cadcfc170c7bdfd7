Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports DrawBlockGroupToolCore.DataObject
''' <summary>
''' Places up to three block types along CurveEntity between BeginPoint and EndPoint, using one of
''' several spacing modes. Callers set the properties and then call DrawBlocks. All distances are
''' lengths measured from the start of the curve each block is placed on.
''' </summary>
Public Class Draw

    ''' <summary>
    ''' The "_actual" points are the buffered span ends. Points without "actual" are the selected
    ''' curve's ends projected onto an offset curve. All are set during DrawBlocks and shared across
    ''' the placement methods.
    ''' </summary>
    Private _actualStartingPoint As New Point3d
    Private _actualEndingPoint As New Point3d
    Private _actualUpstreamOffsetStartPoint As New Point3d
    Private _actualUpstreamOffsetEndPoint As New Point3d
    Private _upstreamOffsetStartPoint As New Point3d
    Private _upstreamOffsetEndPoint As New Point3d
    Private _actualCenterOffsetStartPoint As New Point3d
    Private _actualCenterOffsetEndPoint As New Point3d
    Private _centerOffsetStartPoint As New Point3d
    Private _centerOffsetEndPoint As New Point3d
    Private _actualDownstreamOffsetStartPoint As New Point3d
    Private _actualDownstreamOffsetEndPoint As New Point3d
    Private _downstreamOffsetStartPoint As New Point3d
    Private _downstreamOffsetEndPoint As New Point3d
    ''' <summary>
    ''' Holds only "+" or "-". It is set once per DrawBlocks call and read by every placement
    ''' method.
    ''' </summary>
    Private _direction As String = "+"
    Private objIdCollection As ObjectIdCollection

    Public Property UpStreamBlock() As Block
    Public Property UpstreamBlockPlacement As String
    Public Property UpstreamOffset As Double
    Public Property UpstreamSpacing As Double
    Public Property UpstreamBlockOffsetCurve As Curve

    Public Property CenterBlock() As Block
    Public Property CenterOffset As Double
    Public Property CenterSpacing As Double
    Public Property CenterBlockOffsetCurve As Curve

    Public Property DownstreamBlock() As Block
    Public Property DownstreamBlockPlacement As String
    Public Property DownstreamOffset As Double
    Public Property DownstreamSpacing As Double
    Public Property DownstreamBlockOffsetCurve As Curve

    Public Property BeginPoint As Point3d
    Public Property EndPoint As Point3d
    Public Property BeginPointBufferDistance As Double
    Public Property EndPointBufferDistance As Double

    ''' <summary>
    ''' SpacingAmount starts as a length, but several modes negate it in place for direction "-".
    ''' </summary>
    Public Property SpacingType As String
    Public Property SpacingAmount As Double

    Public Property AngleOrientation As String
    Public Property Angle As Double

    Public Property JustificationBlock As String
    Public Property JustificationPlacement As String

    Public Property CurveEntity As Curve
    Public Property SelectedCurveStartingPoint As Point3d
    Public Property SelectedCurveEndingPoint As Point3d
    Public Property GroupingEnabled As Boolean = False

    Public Sub DrawBlocks()
        ' Collects the ids of the blocks placed during this call, for grouping. It is recreated at
        ' the start of every call.
        objIdCollection = New ObjectIdCollection

        'Copy the blocks to local.
        If UpStreamBlock IsNot Nothing Then UpStreamBlock.CopyBlockToLocal()
        If CenterBlock IsNot Nothing Then CenterBlock.CopyBlockToLocal()
        If DownstreamBlock IsNot Nothing Then DownstreamBlock.CopyBlockToLocal()

        ' The direction must be known before the actual points are computed, because the buffer
        ' distances move the points opposite ways for "+" and "-".
        _direction = GetDirectionToMoveAlongSelectedObject()
        Try
            ' If the buffered points cannot be found, the error is passed to the caller, and
            ' nothing is placed or grouped.
            GetActualStartingAndEndingPoints()
        Catch ex As Exception
            Throw
        End Try

        ' Matching is exact and case-sensitive. Any other SpacingType places nothing, though
        ' grouping below still runs.
        Select Case SpacingType
            Case "Increment"
                DrawBlocksByIncrement()
            Case "Even"
                DrawBlocksEven()
            Case "Max Spacing"
                DrawBlocksByMaxSpacing()
            Case "Once"
                DrawBlocksOnce()
            Case "Each Vertex"
                DrawBlocksOnEachVertex()
            Case "End Points"
                DrawBlocksOnEndPoints()
        End Select

        If GroupingEnabled = True Then Me.Group()
    End Sub
    Private Sub DrawBlocksByIncrement()

        'First establish the variables.
        Dim upstreamBlockCurrentDistance As Double = 0
        Dim upstreamBlockCurrentPoint As New Point3d(0, 0, 0)
        Dim centerBlockCurrentDistance As Double = 0
        Dim centerBlockCurrentPoint As New Point3d
        Dim downStreamBlockCurrentDistance As Double = 0
        Dim downstreamBlockCurrentPoint As New Point3d(0, 0, 0)
        Dim derivative As New Vector3d
        Dim upstreamCurve As Curve = Nothing
        Dim actualUpstreamStartPoint As New Point3d
        Dim upstreamStartPoint As New Point3d
        Dim actualUpstreamEndPoint As New Point3d
        Dim upstreamEndPoint As New Point3d
        Dim centerCurve As Curve = Nothing
        Dim actualCenterStartPoint As New Point3d
        Dim centerStartPoint As New Point3d
        Dim actualCenterEndPoint As New Point3d
        Dim centerEndPoint As New Point3d
        Dim downstreamCurve As Curve = Nothing
        Dim actualDownstreamStartPoint As New Point3d
        Dim downstreamStartPoint As New Point3d
        Dim actualDownstreamEndPoint As New Point3d
        Dim downstreamEndPoint As New Point3d

        'Set variables used while drawing the blocks.
        Dim block_EntityLevel_DrawCenterBlock As Boolean = True
        Dim block_EntityLevel_DownstreamLoopDone As Boolean = False
        Dim block_EntityLevel_CenterLoopDone As Boolean = False
        Dim block_EntityLevel_UpstreamLoopDone As Boolean = False
        Dim block_EntityLevel_DrawDownstreamBlock As Boolean = False
        Dim block_EntityLevel_CenterBlock_DrawBlock As Boolean = False
        Dim block_EntityLevel_UpstreamBlock_DrawBlock As Boolean = False

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument().Database.TransactionManager.StartTransaction()
            Try

                'Set starting and ending offset points.
                If DownstreamBlockOffsetCurve IsNot Nothing Then
                    _actualDownstreamOffsetStartPoint = DirectCast(DownstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
                    _actualDownstreamOffsetEndPoint = DirectCast(DownstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
                    _downstreamOffsetStartPoint = DirectCast(DownstreamBlockOffsetCurve, Curve).GetClosestPointTo(SelectedCurveStartingPoint, False)
                    _downstreamOffsetEndPoint = DirectCast(DownstreamBlockOffsetCurve, Curve).GetClosestPointTo(SelectedCurveEndingPoint, False)
                End If
                If CenterBlockOffsetCurve IsNot Nothing Then
                    _actualCenterOffsetStartPoint = DirectCast(CenterBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
                    _actualCenterOffsetEndPoint = DirectCast(CenterBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
                    _centerOffsetStartPoint = DirectCast(CenterBlockOffsetCurve, Curve).GetClosestPointTo(SelectedCurveStartingPoint, False)
                    _centerOffsetEndPoint = DirectCast(CenterBlockOffsetCurve, Curve).GetClosestPointTo(SelectedCurveEndingPoint, False)
                End If
                If UpstreamBlockOffsetCurve IsNot Nothing Then
                    _actualUpstreamOffsetStartPoint = DirectCast(UpstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
                    _actualUpstreamOffsetEndPoint = DirectCast(UpstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
                    _upstreamOffsetStartPoint = DirectCast(UpstreamBlockOffsetCurve, Curve).GetClosestPointTo(SelectedCurveStartingPoint, False)
                    _upstreamOffsetEndPoint = DirectCast(UpstreamBlockOffsetCurve, Curve).GetClosestPointTo(SelectedCurveEndingPoint, False)
                End If

                ' Get the location of the block we will place first - the block that will be most in the middle of the placed object.
                centerBlockCurrentDistance = Me.GetCenterBlockDistanceByBlockJustification

                If _direction = "-" Then
                    ' SpacingAmount is set in place to a signed step, so the additions further
                    ' down step backwards along the curve. Only its magnitude is read, so a later
                    ' call on the same instance still steps the right way.
                    SpacingAmount = -Math.Abs(SpacingAmount)
                Else
                    SpacingAmount = Math.Abs(SpacingAmount)
                End If

                ' Set the variables that will be used during the blocking placements.
                If DownstreamBlockOffsetCurve IsNot Nothing Then
                    downstreamCurve = DownstreamBlockOffsetCurve
                    downstreamStartPoint = _downstreamOffsetStartPoint
                    actualDownstreamStartPoint = _actualDownstreamOffsetStartPoint
                    downstreamEndPoint = _downstreamOffsetEndPoint
                    actualDownstreamEndPoint = _actualDownstreamOffsetEndPoint
                Else
                    downstreamCurve = CurveEntity
                    downstreamStartPoint = SelectedCurveStartingPoint
                    actualDownstreamStartPoint = _actualStartingPoint
                    downstreamEndPoint = SelectedCurveEndingPoint
                    actualDownstreamEndPoint = _actualEndingPoint
                End If
                If CenterBlockOffsetCurve IsNot Nothing Then
                    centerCurve = CenterBlockOffsetCurve
                    centerStartPoint = _centerOffsetStartPoint
                    actualCenterStartPoint = _actualCenterOffsetStartPoint
                    centerEndPoint = _centerOffsetEndPoint
                    actualCenterEndPoint = _actualCenterOffsetEndPoint
                Else
                    centerCurve = CurveEntity
                    centerStartPoint = SelectedCurveStartingPoint
                    actualCenterStartPoint = _actualStartingPoint
                    centerEndPoint = SelectedCurveEndingPoint
                    actualCenterEndPoint = _actualEndingPoint
                End If
                If UpstreamBlockOffsetCurve IsNot Nothing Then
                    upstreamCurve = UpstreamBlockOffsetCurve
                    upstreamStartPoint = _upstreamOffsetStartPoint
                    actualUpstreamStartPoint = _actualUpstreamOffsetStartPoint
                    upstreamEndPoint = _upstreamOffsetEndPoint
                    actualUpstreamEndPoint = _actualUpstreamOffsetEndPoint
                Else
                    upstreamCurve = CurveEntity
                    upstreamStartPoint = SelectedCurveStartingPoint
                    actualUpstreamStartPoint = _actualStartingPoint
                    upstreamEndPoint = SelectedCurveEndingPoint
                    actualUpstreamEndPoint = _actualEndingPoint
                End If

                ' Each pass places at most one downstream, one center and one upstream block
                ' around centerBlockCurrentDistance, then advances it. The loop ends only when all
                ' three done flags are set. A flag is never cleared once set, so each block type
                ' stops on its own while the others continue.
                Do While block_EntityLevel_DrawCenterBlock = True

                    Try
                        If Not DownstreamBlock Is Nothing Then
                            If block_EntityLevel_DownstreamLoopDone = False Then
                                If _direction = "-" Then
                                    downStreamBlockCurrentDistance = centerBlockCurrentDistance + DownstreamSpacing
                                Else
                                    ' The downstream block sits DownstreamSpacing behind the
                                    ' center block in the travel direction, so the sign of the
                                    ' offset follows _direction.
                                    downStreamBlockCurrentDistance = centerBlockCurrentDistance - DownstreamSpacing
                                End If

                                'PLACE DOWNSTREAM BLOCK! 
                                'Drawing the blocks upstream as we increment downstream for this value in the loop.
                                'This is where the logic to draw blocks, or not draw blocks is determined
                                Me.PlaceBlockRules(downStreamBlockCurrentDistance, downstreamCurve, downstreamStartPoint, actualDownstreamStartPoint, downstreamEndPoint, actualDownstreamEndPoint, _
                                                   block_EntityLevel_DrawDownstreamBlock, block_EntityLevel_DownstreamLoopDone)
                                If block_EntityLevel_DrawDownstreamBlock = True Then
                                    downstreamBlockCurrentPoint = downstreamCurve.GetPointAtDist(downStreamBlockCurrentDistance)
                                    derivative = downstreamCurve.GetFirstDerivative(downstreamBlockCurrentPoint)
                                    DrawDownstreamBlock(downstreamBlockCurrentPoint, derivative)
                                End If
                            Else
                                block_EntityLevel_DownstreamLoopDone = True
                            End If
                        Else
                            block_EntityLevel_DownstreamLoopDone = True
                        End If

                        'PLACE CENTER BLOCK! 
                        'First logic to place/draw center block.
                        If block_EntityLevel_CenterLoopDone = False Then
                            Me.PlaceBlockRules(centerBlockCurrentDistance, centerCurve, centerStartPoint, actualCenterStartPoint, centerEndPoint, actualCenterEndPoint, _
                                               block_EntityLevel_CenterBlock_DrawBlock, block_EntityLevel_CenterLoopDone)

                            If block_EntityLevel_CenterBlock_DrawBlock = True Then
                                centerBlockCurrentPoint = centerCurve.GetPointAtDist(centerBlockCurrentDistance)
                                derivative = centerCurve.GetFirstDerivative(centerBlockCurrentPoint)
                                DrawCenterBlock(centerBlockCurrentPoint, derivative)
                            End If
                        Else
                            'Set variable to true, therefore no more processing will be done in following loops.
                            block_EntityLevel_CenterLoopDone = True
                        End If

                        'PLACE UPSTREAM BLOCK! 
                        'Final logic to place/draw the upstream blocks.
                        'This logic does the upstream and the incremting of distance.
                        If UpStreamBlock IsNot Nothing Then
                            If block_EntityLevel_UpstreamLoopDone = False Then

                                'logic for deterimining positon of the upstream block - increment up.
                                If _direction = "-" Then
                                    ' The upstream block sits UpstreamSpacing ahead of the center
                                    ' block in the travel direction, mirroring the downstream
                                    ' case.
                                    upstreamBlockCurrentDistance = centerBlockCurrentDistance - UpstreamSpacing
                                Else
                                    upstreamBlockCurrentDistance = centerBlockCurrentDistance + UpstreamSpacing
                                End If

                                'place upstream block...
                                Me.PlaceBlockRules(upstreamBlockCurrentDistance, upstreamCurve, upstreamStartPoint, actualUpstreamStartPoint, upstreamEndPoint, actualUpstreamEndPoint, _
                                                   block_EntityLevel_UpstreamBlock_DrawBlock, block_EntityLevel_UpstreamLoopDone)
                                If block_EntityLevel_UpstreamBlock_DrawBlock = True Then
                                    upstreamBlockCurrentPoint = upstreamCurve.GetPointAtDist(upstreamBlockCurrentDistance)
                                    derivative = upstreamCurve.GetFirstDerivative(upstreamBlockCurrentPoint)
                                    DrawUpstreamBlock(upstreamBlockCurrentPoint, derivative)
                                End If

                                'logic for incrementing the next distance to upstream.
                                If _direction = "-" Then
                                    centerBlockCurrentDistance = centerBlockCurrentDistance - UpstreamSpacing
                                Else
                                    ' The center distance advances twice per pass: here by
                                    ' UpstreamSpacing, only while upstream placement is still
                                    ' running, and below by SpacingAmount. Example with "+",
                                    ' center at 10, DownstreamSpacing 3, UpstreamSpacing 2 and
                                    ' SpacingAmount 20: the pass places downstream at 7, center at
                                    ' 10 and upstream at 12, and the next pass starts at 32.
                                    centerBlockCurrentDistance = centerBlockCurrentDistance + UpstreamSpacing
                                End If
                            Else
                                block_EntityLevel_UpstreamLoopDone = True
                            End If
                        Else
                            block_EntityLevel_UpstreamLoopDone = True
                        End If

                        'increment up the center for each pass of the loop.
                        centerBlockCurrentDistance = centerBlockCurrentDistance + SpacingAmount

                        If block_EntityLevel_DownstreamLoopDone = True And block_EntityLevel_CenterLoopDone = True And block_EntityLevel_UpstreamLoopDone = True Then
                            block_EntityLevel_DrawCenterBlock = False
                        End If
                    Catch ex As Exception
                        ' Only the message of the inner exception is carried into the new one.
                        Throw New Exception(String.Format("Unable to draw blocks by increment.  Error Message: {0}", ex.Message))
                    End Try
                Loop


            Catch ex As Exception
                Throw
            Finally
                ' Commit runs in Finally, so blocks placed before an exception stay in the drawing
                ' while the exception still propagates.
                tr.Commit()
            End Try
        End Using
    End Sub
    Private Sub DrawBlocksEven()
        Dim currentPoint As New Point3d
        Dim currentDistance As Double = 0

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument().Database.TransactionManager.StartTransaction()
            Try
                Dim placementCurve As Curve = Nothing
                Dim actualEndPoint As New Point3d
                Dim actualStartPoint As New Point3d
                Dim derivative As New Vector3d

                'Set the place the points for where the offset curve begin and end.
                GetOffsetsStartAndEndPoints()
                If CenterBlockOffsetCurve IsNot Nothing Then
                    ' Even spacing places only the center block, on its own curve.
                    placementCurve = CenterBlockOffsetCurve
                    actualStartPoint = _actualCenterOffsetStartPoint
                    actualEndPoint = _actualCenterOffsetEndPoint
                Else
                    placementCurve = CurveEntity
                    actualStartPoint = _actualStartingPoint
                    actualEndPoint = _actualEndingPoint
                End If

                'dividide the total of the space into like parts for proper spacing so the whole block distance distance has been covered.
                Dim totalDistance As Double = Math.Abs(placementCurve.GetDistAtPoint(actualEndPoint) - placementCurve.GetDistAtPoint(actualStartPoint))
                Dim spaceBetweenBlocks As Double

                ' SpacingAmount must be nonzero, because a zero makes the quotient infinite and
                ' CInt throws. totalDistance is measured between actualStartPoint and
                ' actualEndPoint.
                Dim numberOfBlocks = CInt(Fix(totalDistance / SpacingAmount))
                Dim totalNumberOfBlocksToIterateThrough As Integer = numberOfBlocks + 1
                ' The length left over after whole spacings is split evenly between the two ends.
                ' Example: totalDistance 105 and SpacingAmount 20 give 5 whole spacings, 6 blocks
                ' and 2.5 at each end. With the start at distance 0, blocks fall at 2.5, 22.5 and
                ' so on through 102.5.
                spaceBetweenBlocks = (totalDistance - (numberOfBlocks * SpacingAmount)) / 2

                'Create an incrementing loop.
                If _direction = "-" Then
                    SpacingAmount = SpacingAmount * -1
                    ' Both the step and the end margin are negated so the walk runs backwards from
                    ' actualStartPoint.
                    spaceBetweenBlocks = spaceBetweenBlocks * -1
                End If

                'Set the starting point.
                currentDistance = placementCurve.GetDistAtPoint(actualStartPoint)
                currentDistance = currentDistance + spaceBetweenBlocks

                ' There is one more block than whole spacings, so both ends of the span get a
                ' block.
                For i = 1 To totalNumberOfBlocksToIterateThrough
                    currentPoint = placementCurve.GetPointAtDist(currentDistance)
                    derivative = placementCurve.GetFirstDerivative(currentPoint)
                    DrawCenterBlock(currentPoint, derivative)
                    currentDistance = currentDistance + SpacingAmount
                Next
            Catch ex As Exception
                Throw
            Finally
                tr.Commit()
            End Try
        End Using

    End Sub
    Private Sub DrawBlocksByMaxSpacing()
        Dim currentPoint As New Point3d
        Dim currentDistance As Double = 0

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument().Database.TransactionManager.StartTransaction()
            Try
                Dim placementCurve As Curve = Nothing
                Dim actualEndPoint As New Point3d
                Dim actualStartPoint As New Point3d
                Dim derivative As New Vector3d
                Dim exitLoop As Boolean = True
                Dim nextDistance As Double = 0

                'Set the place the points for where the offset curve begin and end.
                GetOffsetsStartAndEndPoints()
                ' Max spacing places only the center block, on its own curve.
                If CenterBlockOffsetCurve IsNot Nothing Then
                    placementCurve = CenterBlockOffsetCurve
                    actualStartPoint = _actualCenterOffsetStartPoint
                    actualEndPoint = _actualCenterOffsetEndPoint
                Else
                    placementCurve = CurveEntity
                    actualStartPoint = _actualStartingPoint
                    actualEndPoint = _actualEndingPoint
                End If

                'Increment up until reaching the maximum spacing value.
                currentDistance = placementCurve.GetDistAtPoint(actualStartPoint)

                'If looking downstream...
                If _direction = "-" Then
                    ' The spacing is shrunk to an even spacing no larger than SpacingAmount. Both
                    ' directions divide the span between the actual start and end.
                    SpacingAmount = GetEvenSpaceBetweenBlocks(Math.Abs(placementCurve.GetDistAtPoint(actualEndPoint) - placementCurve.GetDistAtPoint(actualStartPoint)))
                    SpacingAmount = SpacingAmount * -1
                Else
                    SpacingAmount = GetEvenSpaceBetweenBlocks(Math.Abs(placementCurve.GetDistAtPoint(actualEndPoint) - placementCurve.GetDistAtPoint(actualStartPoint)))
                End If

                ' nextDistance holds the distance used on the previous pass. Blocks are placed
                ' while the current distance is still on the near side of the actual end. On the
                ' first pass past it, a final block goes on the actual end point when that end
                ' lies strictly between the previous and current distances and within one spacing
                ' of the previous block. The loop then stops.
                Do While exitLoop = True
                    If _direction = "-" Then

                        'If current block distance is downstream from the actual start point.
                        If currentDistance < placementCurve.GetDistAtPoint(actualEndPoint) Then
                            'the next block distance will be within a space of the length of the object.
                            If placementCurve.GetDistAtPoint(actualEndPoint) < nextDistance And placementCurve.GetDistAtPoint(actualEndPoint) > currentDistance Then
                                If (placementCurve.GetDistAtPoint(actualEndPoint) - nextDistance) >= SpacingAmount Then
                                    derivative = placementCurve.GetFirstDerivative(actualEndPoint)
                                    'place a block
                                    DrawCenterBlock(actualEndPoint, derivative)
                                End If
                            End If

                            'exit because you know that you have gone past the downstream boarder
                            exitLoop = False
                        Else
                            currentPoint = placementCurve.GetPointAtDist(currentDistance)
                            derivative = placementCurve.GetFirstDerivative(currentPoint)
                            DrawCenterBlock(currentPoint, derivative)
                        End If
                    Else
                        'If current block distance is upstream from the actual start point.
                        'look for the condition the current and previous block distance was upstream and 
                        'the actual end point is downstream from the upstream block necessitating a block to be placed at the boundary
                        If currentDistance > placementCurve.GetDistAtPoint(actualEndPoint) Then
                            If placementCurve.GetDistAtPoint(actualEndPoint) > nextDistance And placementCurve.GetDistAtPoint(actualEndPoint) < currentDistance Then
                                If (placementCurve.GetDistAtPoint(actualEndPoint) - nextDistance) <= SpacingAmount Then
                                    derivative = placementCurve.GetFirstDerivative(actualEndPoint)
                                    'place a block
                                    DrawCenterBlock(actualEndPoint, derivative)
                                End If
                            End If

                            exitLoop = False
                        Else
                            currentPoint = placementCurve.GetPointAtDist(currentDistance)
                            derivative = placementCurve.GetFirstDerivative(currentPoint)
                            DrawCenterBlock(currentPoint, derivative)
                        End If
                    End If
                    nextDistance = currentDistance
                    currentDistance = currentDistance + SpacingAmount
                Loop

            Catch ex As Exception
                Throw New Exception(String.Format("Error drawing blocks with max spacing.  Error Message: {0}", ex.Message))
            Finally
                tr.Commit()
            End Try
        End Using

    End Sub
    Private Sub DrawBlocksOnce()

        'First establish the variables.
        Dim upstreamBlockCurrentDistance As Double = 0
        Dim upstreamBlockCurrentPoint As New Point3d
        Dim centerBlockCurrentDistance As Double = 0
        Dim centerBlockCurrentPoint As New Point3d
        Dim downstreamBlockCurrentDistance As Double = 0
        Dim downstreamBlockCurrentPoint As New Point3d
        Dim derivative As New Vector3d

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument().Database.TransactionManager.StartTransaction()
            Try
                'Set starting and ending offset points.
                If DownstreamBlockOffsetCurve IsNot Nothing Then
                    _actualDownstreamOffsetStartPoint = DirectCast(DownstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
                    _actualDownstreamOffsetEndPoint = DirectCast(DownstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
                End If
                If CenterBlockOffsetCurve IsNot Nothing Then
                    _actualCenterOffsetStartPoint = DirectCast(CenterBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
                    _actualCenterOffsetEndPoint = DirectCast(CenterBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
                End If
                If UpstreamBlockOffsetCurve IsNot Nothing Then
                    _actualUpstreamOffsetStartPoint = DirectCast(UpstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
                    _actualUpstreamOffsetEndPoint = DirectCast(UpstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
                End If

                ' Get the location of the block we will place first - the block that will be most in the middle of the placed object.
                centerBlockCurrentDistance = Me.GetCenterBlockDistanceByBlockJustification

                If DownstreamBlock IsNot Nothing Then
                    If _direction = "-" Then
                        downstreamBlockCurrentDistance = centerBlockCurrentDistance + DownstreamSpacing
                    Else
                        downstreamBlockCurrentDistance = centerBlockCurrentDistance - DownstreamSpacing
                    End If
                    ' Each block is placed only when its distance is not negative and has not
                    ' reached the end distance on its own curve in the travel direction. This mode
                    ' does not loop, so a block out of range is simply skipped.
                    If downstreamBlockCurrentDistance >= 0 Then
                        'note: AutoCAD will thrown and error when trying to get a distance and point at that given distance and that distance was not on the road.
                        'Therefore we check if the center block will be on the object prior to trying to place the block.
                        
                        'If the downstream block was placed upon an offset from the original obect
                        'by using the distance on the original object, the downstream block might be outside 
                        'of the offset and throw an error.
                        If DownstreamBlockOffsetCurve IsNot Nothing Then
                            If IsBeforeEnd(downstreamBlockCurrentDistance, DownstreamBlockOffsetCurve.GetDistAtPoint(_actualDownstreamOffsetEndPoint)) Then
                                downstreamBlockCurrentPoint = DownstreamBlockOffsetCurve.GetPointAtDist(downstreamBlockCurrentDistance)
                                derivative = DownstreamBlockOffsetCurve.GetFirstDerivative(downstreamBlockCurrentPoint)
                                DrawDownstreamBlock(downstreamBlockCurrentPoint, derivative)
                            End If
                        Else
                            If IsBeforeEnd(downstreamBlockCurrentDistance, CurveEntity.GetDistAtPoint(_actualEndingPoint)) Then
                                downstreamBlockCurrentPoint = CurveEntity.GetPointAtDist(downstreamBlockCurrentDistance)
                                derivative = CurveEntity.GetFirstDerivative(downstreamBlockCurrentPoint)
                                DrawDownstreamBlock(downstreamBlockCurrentPoint, derivative)
                            End If
                        End If
                    End If
                End If

                'second draw the center one.
                If centerBlockCurrentDistance >= 0 Then
                    'note: AutoCAD will thrown and error when trying to get a distance and point at that given distance and that distance was not on the road.
                    'Therefore we check if the center block will be on the object prior to trying to place the block.
                    If CenterBlockOffsetCurve IsNot Nothing Then
                        If IsBeforeEnd(centerBlockCurrentDistance, CenterBlockOffsetCurve.GetDistAtPoint(_actualCenterOffsetEndPoint)) Then
                            centerBlockCurrentPoint = CenterBlockOffsetCurve.GetPointAtDist(centerBlockCurrentDistance)
                            derivative = CenterBlockOffsetCurve.GetFirstDerivative(centerBlockCurrentPoint)
                            DrawCenterBlock(centerBlockCurrentPoint, derivative)
                        End If
                    Else
                        If IsBeforeEnd(centerBlockCurrentDistance, CurveEntity.GetDistAtPoint(_actualEndingPoint)) Then
                            centerBlockCurrentPoint = CurveEntity.GetPointAtDist(centerBlockCurrentDistance)
                            derivative = CurveEntity.GetFirstDerivative(centerBlockCurrentPoint)
                            DrawCenterBlock(centerBlockCurrentPoint, derivative)
                        End If
                    End If
                End If

                If UpStreamBlock IsNot Nothing Then
                    If _direction = "-" Then
                        upstreamBlockCurrentDistance = centerBlockCurrentDistance - UpstreamSpacing
                    Else
                        upstreamBlockCurrentDistance = centerBlockCurrentDistance + UpstreamSpacing
                    End If
                    If upstreamBlockCurrentDistance >= 0 Then
                        'note: AutoCAD will thrown and error when trying to get a distance and point at that given distance and that distance was not on the road.
                        'Therefore we check if the center block will be on the object prior to trying to place the block.
                        If UpstreamBlockOffsetCurve IsNot Nothing Then

                            If IsBeforeEnd(upstreamBlockCurrentDistance, UpstreamBlockOffsetCurve.GetDistAtPoint(_actualUpstreamOffsetEndPoint)) Then
                                upstreamBlockCurrentPoint = UpstreamBlockOffsetCurve.GetPointAtDist(upstreamBlockCurrentDistance)
                                derivative = UpstreamBlockOffsetCurve.GetFirstDerivative(upstreamBlockCurrentPoint)
                                DrawUpstreamBlock(upstreamBlockCurrentPoint, derivative)
                            End If
                        Else
                            If IsBeforeEnd(upstreamBlockCurrentDistance, CurveEntity.GetDistAtPoint(_actualEndingPoint)) Then
                                upstreamBlockCurrentPoint = CurveEntity.GetPointAtDist(upstreamBlockCurrentDistance)
                                derivative = CurveEntity.GetFirstDerivative(upstreamBlockCurrentPoint)
                                DrawUpstreamBlock(upstreamBlockCurrentPoint, derivative)
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(String.Format("Error drawing blocks once.  Error Message: {0}", ex.Message))
            Finally
                tr.Commit()
            End Try
        End Using
    End Sub
    Private Sub DrawBlocksOnEachVertex()
        'Draw a block on each vertex.
        Try
            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument().Database.TransactionManager.StartTransaction()
                Try
                    Dim vertexPolyline As Polyline

                    'Set the offsets.
                    Dim curveForGettingVertexes As Curve = Nothing
                    If CenterBlockOffsetCurve IsNot Nothing Then
                        curveForGettingVertexes = CenterBlockOffsetCurve
                    Else
                        curveForGettingVertexes = CurveEntity
                    End If
                    ' Only a lightweight Polyline yields vertices. Any other curve type places
                    ' nothing.
                    vertexPolyline = TryCast(curveForGettingVertexes, Polyline)
                    If vertexPolyline IsNot Nothing Then
                        ' Buffers, BeginPoint and EndPoint are not used here. Every vertex gets a
                        ' center block, including both ends.
                        For i = 0 To (vertexPolyline.NumberOfVertices - 1)
                            ' 3D point on polyline at vertex
                            Dim pt As Point3d = vertexPolyline.GetPoint3dAt(i)

                            Dim derivative As Vector3d = vertexPolyline.GetFirstDerivative(pt)

                            ' Draw center block
                            DrawCenterBlock(pt, derivative)
                        Next
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    tr.Commit()
                End Try
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("Unable to draw block on each vertex.  Error Message: {0}", ex.Message))
        End Try
    End Sub
    Private Sub DrawBlocksOnEndPoints()
        Try
            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument().Database.TransactionManager.StartTransaction()
                Try
                    Dim curveForGettingEndPoints As Curve = Nothing
                    Dim derivativePoint As New Vector3d
                    If CenterBlockOffsetCurve IsNot Nothing Then
                        curveForGettingEndPoints = CenterBlockOffsetCurve
                    Else
                        curveForGettingEndPoints = CurveEntity
                    End If
                    ' Uses the ends of the whole curve, ignoring BeginPoint, EndPoint and the
                    ' buffers.
                    derivativePoint = curveForGettingEndPoints.GetFirstDerivative(curveForGettingEndPoints.StartPoint)
                    DrawCenterBlock(curveForGettingEndPoints.StartPoint, derivativePoint)
                    derivativePoint = curveForGettingEndPoints.GetFirstDerivative(curveForGettingEndPoints.EndPoint)
                    DrawCenterBlock(curveForGettingEndPoints.EndPoint, derivativePoint)
                Catch ex As Exception
                    Throw New Exception(String.Format("Unable to draw blocks on end points.  Error Message: {0}", ex.Message))
                Finally
                    tr.Commit()
                End Try
            End Using
        Catch ex As Exception
            Throw
        End Try

    End Sub
    Private Sub GetActualStartingAndEndingPoints()

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument().Database.TransactionManager.StartTransaction()
            'gets the actual starting and ending points
            Try
                If CurveEntity IsNot Nothing Then
                    'Get the Beginning point - try the buffer distance.
                    'Check that beginning bufferdistance is on curve
                    'If beginning bufferdistance is on curve check beginning point is on curve
                    'If not, reset starting point to beginning of curve
                    '-----------------
                    'In only ended up doing the buffer distance for certain types of access space - only on selection.
                    'For instance, in the case of increment ending up with less room than the spacing defined, you would not want a 
                    'block place at the end of the road when doing four way splits.
                    '-----------------
                    If CurveEntity.GetDistAtPoint(BeginPoint) >= 0 Then
                        _actualStartingPoint = BeginPoint
                    Else
                        _actualStartingPoint = SelectedCurveStartingPoint
                    End If

                    ' The begin buffer applies only to "Increment", "Max Spacing" and "Once". The
                    ' end buffer below leaves out "Once". Both buffers move their point inward
                    ' along the travel direction. Example with "+", start at 100, end at 400 and
                    ' buffers of 10 and 15: the span becomes 110 to 385.
                    If BeginPointBufferDistance > 0 AndAlso (SpacingType = "Increment" Or SpacingType = "Max Spacing" Or SpacingType = "Once") Then
                        'First need to determine if you want to actually move the starting point to place the block.
                        Dim beginPointMovedDistance As Double = CurveEntity.GetDistAtPoint(_actualStartingPoint)
                        If _direction = "-" Then
                            beginPointMovedDistance = beginPointMovedDistance - BeginPointBufferDistance
                        Else
                            beginPointMovedDistance = beginPointMovedDistance + BeginPointBufferDistance
                        End If
                        ' A buffer that pushes past the curve's end makes GetPointAtDist throw.
                        ' The error is rewrapped below, and DrawBlocks then places nothing.
                        _actualStartingPoint = CurveEntity.GetPointAtDist(beginPointMovedDistance)
                    End If

                    'Get the ending point - first determine if the point is oon curve.
                    If CurveEntity.GetDistAtPoint(EndPoint) >= 0 Then
                        _actualEndingPoint = EndPoint
                    Else
                        _actualEndingPoint = SelectedCurveEndingPoint
                    End If
                    'Get the actual ending point - try the buffer distance.
                    If EndPointBufferDistance > 0 AndAlso (SpacingType = "Increment" Or SpacingType = "Max Spacing") Then
                        'first need to deteremine if you want to actually move the starting point to place the block.
                        Dim endPointMovedDistance As Double = CurveEntity.GetDistAtPoint(_actualEndingPoint)
                        If _direction = "-" Then
                            endPointMovedDistance = endPointMovedDistance + EndPointBufferDistance
                        Else
                            endPointMovedDistance = endPointMovedDistance - EndPointBufferDistance
                        End If
                        _actualEndingPoint = CurveEntity.GetPointAtDist(endPointMovedDistance)
                    End If
                End If

            Catch ex As Exception
                Throw New Exception("Cannot find actual starting and ending points. Error Message: " + ex.Message)
            Finally
                tr.Commit()
            End Try
        End Using

    End Sub
    Private Sub GetOffsetsStartAndEndPoints()
        If UpstreamBlockOffsetCurve IsNot Nothing Then
            _actualUpstreamOffsetStartPoint = DirectCast(UpstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
            _actualUpstreamOffsetEndPoint = DirectCast(UpstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
        End If
        If CenterBlockOffsetCurve IsNot Nothing Then
            _actualCenterOffsetStartPoint = DirectCast(CenterBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
            _actualCenterOffsetEndPoint = DirectCast(CenterBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
        End If
        If DownstreamBlockOffsetCurve IsNot Nothing Then
            _actualDownstreamOffsetStartPoint = DirectCast(DownstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualStartingPoint, False)
            _actualDownstreamOffsetEndPoint = DirectCast(DownstreamBlockOffsetCurve, Curve).GetClosestPointTo(_actualEndingPoint, False)
        End If
    End Sub
    Private Function GetDirectionToMoveAlongSelectedObject() As String
        Dim distanceOfEndPoint As Double = 0
        Dim direction As String = "+"   'Default to from the start point to the endpoint.
        Dim distanceOfBeginPoint As Double = CurveEntity.GetDistAtPoint(BeginPoint)
        distanceOfEndPoint = CurveEntity.GetDistAtPoint(EndPoint)
        ' "-" means BeginPoint lies farther along the curve than EndPoint, so placement runs
        ' toward the curve's start. Equal distances keep "+".
        If distanceOfBeginPoint > distanceOfEndPoint Then
            direction = "-"
        End If
        Return direction
    End Function
    ''' <summary>
    ''' The caller has already negated the heading. With that, a non-negative offset gives the curve
    ''' heading minus 90 degrees and a negative offset gives the heading plus 90 degrees. Example:
    ''' for a curve heading along +X, offset 5 gives -π/2 and offset -5 gives π/2, so blocks on
    ''' opposite sides point opposite ways.
    ''' </summary>
    Private Shared Function GetNormalAngle(offset As Double, blockAngle As Double) As Double
        If offset >= 0 Then
            blockAngle = (Math.PI / 2) - blockAngle - Math.PI
        Else
            blockAngle = (Math.PI / 2) - blockAngle
        End If
        Return blockAngle
    End Function
    ''' <summary>
    ''' Both branches subtract 90 degrees. The result is the normal angle turned a further quarter
    ''' turn clockwise: heading minus π for a non-negative offset, and the heading itself for a
    ''' negative one.
    ''' </summary>
    Private Shared Function MakePerpendicular(offset As Double, blockAngle As Double) As Double
        If offset >= 0 Then
            blockAngle = (blockAngle - (Math.PI / 2))
        Else
            blockAngle = (blockAngle) - (Math.PI / 2)
        End If
        Return blockAngle
    End Function
    Private Function GetEvenSpaceBetweenBlocks(totalDistance As Double) As Double
        Dim evenSpace As Double = 0
        ' Mod on Doubles is exact, so only an exact multiple keeps the plain quotient. Otherwise
        ' the gap count is rounded up, so the result never exceeds SpacingAmount. Example: 90 with
        ' spacing 30 gives 30, and 100 with spacing 30 gives 4 gaps of 25.
        If totalDistance Mod SpacingAmount = 0 Then
            evenSpace = totalDistance / Fix(totalDistance / SpacingAmount)
        Else
            evenSpace = totalDistance / (Fix(totalDistance / SpacingAmount) + 1)
        End If
        Return evenSpace
    End Function
    ''' <summary>
    ''' True when distance has not reached endDistance in the travel direction.
    ''' </summary>
    Private Function IsBeforeEnd(distance As Double, endDistance As Double) As Boolean
        If _direction = "-" Then
            Return distance > endDistance
        End If
        Return distance < endDistance
    End Function
    ''' <summary>
    ''' Returns the along-curve distance of the first center block. When the downstream block is
    ''' justified, the center goes DownstreamSpacing past it in the travel direction. When the upstream block is justified,
    ''' the center goes UpstreamSpacing before it. "upstream edge" pulls the position back by the
    ''' block's extent to its max point, and "downstream edge" pushes it forward by the extent to
    ''' its min point. Any other placement uses the actual start point.
    ''' </summary>
    Private Function GetCenterBlockDistanceByBlockJustification() As Double
        Dim blockPoint As New Point3d
        Dim blockDistance As Double = 0

        ' Matching ignores case. Any JustificationBlock other than the two named values justifies
        ' by the center block.
        Select Case JustificationBlock.ToLower()
            Case "downstream block"
                'Move the point upstream of the object by the distance of the downstream block.
                Select Case JustificationPlacement.ToLower()
                    Case "upstream edge"
                        Dim actualDistance As Double = 0
                        If DownstreamBlockOffsetCurve IsNot Nothing Then
                            Try
                                actualDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(_actualDownstreamOffsetStartPoint) - DownstreamBlock.BlockExtentsDistanceToMaxPointFromOrigin
                                blockPoint = DownstreamBlockOffsetCurve.GetPointAtDist(actualDistance)
                            Catch
                            End Try
                            ' Example: a downstream block at 50 with DownstreamSpacing 3 puts the
                            ' center at 53.
                            blockDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(blockPoint) + DownstreamSpacing
                        Else
                            Try
                                actualDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) - DownstreamBlock.BlockExtentsDistanceToMaxPointFromOrigin
                                blockPoint = CurveEntity.GetPointAtDist(CurveEntity.GetDistAtPoint(_actualStartingPoint) - DownstreamBlock.BlockExtentsDistanceToMaxPointFromOrigin)
                            Catch
                            End Try
                            blockDistance = CurveEntity.GetDistAtPoint(blockPoint) + DownstreamSpacing
                        End If

                    Case "downstream edge"
                        If DownstreamBlockOffsetCurve IsNot Nothing Then
                            Dim actualDistance As Double = DownstreamBlockOffsetCurve.GetDistAtPoint(_actualDownstreamOffsetStartPoint) + DownstreamBlock.BlockExtentsDistanceToMinPointFromOrigin
                            blockPoint = DownstreamBlockOffsetCurve.GetPointAtDist(actualDistance)
                            blockDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(blockPoint) + DownstreamSpacing
                        Else
                            Dim actualDistance As Double = CurveEntity.GetDistAtPoint(_actualStartingPoint) + DownstreamBlock.BlockExtentsDistanceToMinPointFromOrigin
                            blockPoint = CurveEntity.GetPointAtDist(actualDistance)
                            blockDistance = CurveEntity.GetDistAtPoint(blockPoint) + DownstreamSpacing
                        End If
                    Case Else
                        If DownstreamBlockOffsetCurve IsNot Nothing Then
                            blockPoint = _actualDownstreamOffsetStartPoint
                            blockDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(blockPoint) + DownstreamSpacing
                        Else
                            blockPoint = _actualStartingPoint
                            blockDistance = CurveEntity.GetDistAtPoint(blockPoint) + DownstreamSpacing
                        End If
                End Select
                ' In reverse travel the downstream block trails at the larger distance, so the
                ' center sits DownstreamSpacing below the reference rather than above it.
                If _direction = "-" Then
                    blockDistance = blockDistance - 2 * DownstreamSpacing
                End If
            Case "upstream block"
                'Move the point upstream of the object by the distance of the upstream block.

                Select Case JustificationPlacement.ToLower()
                    Case "upstream edge"
                        Dim actualDistance As Double = 0
                        If UpstreamBlockOffsetCurve IsNot Nothing Then
                            Try
                                actualDistance = UpstreamBlockOffsetCurve.GetDistAtPoint(_actualUpstreamOffsetStartPoint) - UpStreamBlock.BlockExtentsDistanceToMaxPointFromOrigin
                                blockDistance = actualDistance - UpstreamSpacing
                            Catch
                            End Try
                        Else
                            Try
                                actualDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) - UpStreamBlock.BlockExtentsDistanceToMaxPointFromOrigin
                                blockDistance = actualDistance - UpstreamSpacing
                            Catch
                            End Try
                        End If
                    Case "downstream edge"
                        If UpstreamBlockOffsetCurve IsNot Nothing Then
                            Dim actualDistance As Double = UpstreamBlockOffsetCurve.GetDistAtPoint(_actualUpstreamOffsetStartPoint) + UpStreamBlock.BlockExtentsDistanceToMinPointFromOrigin
                            Dim actualEndPoint As Point3d = UpstreamBlockOffsetCurve.GetPointAtDist(actualDistance)
                            blockDistance = UpstreamBlockOffsetCurve.GetDistAtPoint(actualEndPoint) - UpstreamSpacing
                        Else
                            Dim actualDistance As Double = CurveEntity.GetDistAtPoint(_actualStartingPoint) + UpStreamBlock.BlockExtentsDistanceToMinPointFromOrigin
                            Dim actualEndPoint As Point3d = CurveEntity.GetPointAtDist(actualDistance)
                            blockDistance = CurveEntity.GetDistAtPoint(actualEndPoint) - UpstreamSpacing

                        End If
                    Case Else
                        If UpstreamBlockOffsetCurve IsNot Nothing Then
                            Dim actualEndPoint As Point3d = _actualUpstreamOffsetStartPoint
                            blockDistance = UpstreamBlockOffsetCurve.GetDistAtPoint(actualEndPoint) - UpstreamSpacing
                        Else
                            Dim actualEndPoint As Point3d = _actualStartingPoint
                            blockDistance = CurveEntity.GetDistAtPoint(actualEndPoint) - UpstreamSpacing
                        End If

                End Select

            Case Else

                Select Case JustificationPlacement.ToLower()
                    Case "upstream edge"
                        If CenterBlockOffsetCurve IsNot Nothing Then
                            ' If the lookup throws, the error is swallowed and blockDistance stays
                            ' at 0.
                            Try
                                blockDistance = CenterBlockOffsetCurve.GetDistAtPoint(_actualCenterOffsetStartPoint) - CenterBlock.BlockExtentsDistanceToMaxPointFromOrigin
                            Catch
                            End Try
                        Else
                            Try
                                blockDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) - CenterBlock.BlockExtentsDistanceToMaxPointFromOrigin
                            Catch
                            End Try
                        End If

                    Case "downstream edge"
                        If CenterBlockOffsetCurve IsNot Nothing Then
                            blockDistance = CenterBlockOffsetCurve.GetDistAtPoint(_actualCenterOffsetStartPoint) + CenterBlock.BlockExtentsDistanceToMinPointFromOrigin
                        Else
                            blockDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) + CenterBlock.BlockExtentsDistanceToMinPointFromOrigin
                        End If
                    Case Else
                        If CenterBlockOffsetCurve IsNot Nothing Then
                            blockDistance = CenterBlockOffsetCurve.GetDistAtPoint(_actualCenterOffsetStartPoint)
                        Else
                            blockDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint)
                        End If

                End Select
        End Select

        Return blockDistance
    End Function
    Private Sub DrawDownstreamBlock(point As Point3d, firstDerivative As Vector3d)
        Dim curveAngle As Double = Math.Atan2(firstDerivative.Y, firstDerivative.X)
        Dim direction As String = Me.GetDirectionToMoveAlongSelectedObject
        curveAngle = curveAngle * (-1)
        Dim downstreamBlockAngle As Double
        ' Only "relative" follows the curve here. Every other value, including "perpendicular",
        ' uses the fixed Angle.
        If AngleOrientation.ToLower() = "relative" Then
            downstreamBlockAngle = GetNormalAngle(DownstreamOffset, curveAngle) 'Actually calculating the block angle.
        Else
            downstreamBlockAngle = (Me.Angle * (Math.PI / 180))
        End If
        If _direction = "-" Then
            'If the direction is moving UPSTREAM (going against the driving direction)...
            'calculate the block angle and make sure you subtract 180 degrees.
            downstreamBlockAngle = downstreamBlockAngle + Math.PI
        End If
        Dim oBlockId As ObjectId = DownstreamBlock.PlaceBlock(point, downstreamBlockAngle)
        If Not oBlockId = Nothing Then
            objIdCollection.Add(oBlockId)
        End If
    End Sub
    Private Sub DrawCenterBlock(point As Point3d, firstDerivative As Vector3d)
        If CenterBlock Is Nothing Then Return
        Dim curveAngle As Double = Math.Atan2(firstDerivative.Y, firstDerivative.X)
        ' Negating the heading lets GetNormalAngle return the heading plus or minus 90 degrees.
        curveAngle = curveAngle * (-1)

        'If relative, calculates the angle that is normal to the line.
        Dim centerBlockAngle As Double
        If AngleOrientation.ToLower() = "relative" Then
            centerBlockAngle = GetNormalAngle(CenterOffset, curveAngle) 'Actually calculating the block angle.
        ElseIf AngleOrientation.ToLower = "perpendicular" Then
            centerBlockAngle = GetNormalAngle(CenterOffset, curveAngle)
            centerBlockAngle = MakePerpendicular(CenterOffset, centerBlockAngle)
        Else
            ' Angle is in degrees and is converted to radians, so 90 becomes π/2.
            centerBlockAngle = (Me.Angle * (Math.PI / 180))
        End If

        ' With direction "-", every orientation, including a fixed Angle, is turned a half turn.
        If _direction = "-" Then
            'If the direction is moving UPSTREAM (going against the driving direction)...
            'calculate the block angle and make sure you subtract 180 degrees.
            centerBlockAngle = centerBlockAngle + Math.PI
        End If
        Dim oBlockId As ObjectId = CenterBlock.PlaceBlock(point, centerBlockAngle)
        ' A null id is not collected, so a failed placement is left out of the group.
        If Not oBlockId = Nothing Then
            objIdCollection.Add(oBlockId)
        End If
    End Sub
    Private Sub DrawUpstreamBlock(point As Point3d, firstDerivative As Vector3d)
        Dim curveAngle As Double = Math.Atan2(firstDerivative.Y, firstDerivative.X)
        curveAngle = curveAngle * (-1)
        Dim upstreamBlockAngle As Double
        ' Only "relative" follows the curve here. Every other value, including "perpendicular",
        ' uses the fixed Angle.
        If AngleOrientation.ToLower() = "relative" Then
            upstreamBlockAngle = GetNormalAngle(UpstreamOffset, curveAngle) 'Actually calculating the block angle.
        Else
            upstreamBlockAngle = (Me.Angle * (Math.PI / 180))
        End If
        If _direction = "-" Then
            'If the direction is moving UPSTREAM (going against the driving direction)...
            'calculate the block angle and make sure you subtract 180 degrees.
            upstreamBlockAngle = upstreamBlockAngle + Math.PI
        End If
        Dim oBlockId As ObjectId = UpStreamBlock.PlaceBlock(point, upstreamBlockAngle)
        If Not oBlockId = Nothing Then
            objIdCollection.Add(oBlockId)
        End If
    End Sub
    Private Sub PlaceBlockRules(blockDistance As Double, blockCurve As Curve, startPoint As Point3d, actualStartPoint As Point3d, _
                                curveEndPoint As Point3d, actualEndPoint As Point3d, ByRef placeBlock As Boolean, ByRef exitLoop As Boolean)

        'Round the blockdistance to 4 decimal figures - otherwise you have distances like 1700.0001 being calculated from a distance of 1700
        'for no particular reason except for rounding issues enccountered within Autodesk.
        'Another example would be downstream block is 2' away from center.  Center was 1.5' in front of the main line, down stream was 2' away from center, but needed was 3 gaps of 2' between downstream
        'The way to move forward - to have the expected results is to join the 3 gaps using increment, then the extra room is developed because the increment is placing a block after the available distance.
        'Therefore - choose even spacing, done *almost.  One message, if you make the actual block distance a block the method does not compensate for block spin.


        'First round the parameter values...Autodesk has a rounding issue - where: upstream block was 1' from main line, center was 1.5' in front, and the downstream block was 
        '1' front of the road - blocks would not be placed.
        blockDistance = Math.Round(blockDistance, 4, MidpointRounding.AwayFromZero)
        ' All boundary distances are rounded the same way as blockDistance, so a block landing
        ' exactly on an actual end compares equal and is placed.
        Dim roundedActualStartPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(actualStartPoint), 4, MidpointRounding.AwayFromZero)
        Dim roundedActualEndPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(actualEndPoint), 4, MidpointRounding.AwayFromZero)
        Dim roundedStartPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(startPoint), 4, MidpointRounding.AwayFromZero)
        Dim roundedEndPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(curveEndPoint), 4, MidpointRounding.AwayFromZero)

        ' Decides, for one candidate distance, whether to place a block and whether its pass is
        ' finished. The branches are tested in order and the first match wins. With direction "-"
        ' distances fall as the pass advances, so the start and end comparisons swap roles
        ' compared with the "+" branch.
        If _direction = "-" Then
            If blockDistance > roundedActualStartPointDistance And blockDistance <= roundedEndPointDistance Then
                placeBlock = False
                exitLoop = False
            ElseIf blockDistance < roundedActualEndPointDistance And blockDistance >= roundedStartPointDistance Then
                placeBlock = False
                exitLoop = True
            ElseIf blockDistance <= roundedActualStartPointDistance And blockDistance >= roundedActualEndPointDistance Then
                placeBlock = True
                exitLoop = False
            ElseIf blockDistance > roundedEndPointDistance Then
                placeBlock = False
                exitLoop = False
            Else
                placeBlock = False
                exitLoop = True
            End If
        Else
            ' Example for "+" with the selected start and end at 0 and 500 and the actual points
            ' at 10 and 490. A distance of 5 skips and keeps going because it is inside the begin
            ' buffer. 100 places a block. 495 skips and ends the pass because it is inside the end
            ' buffer. -5 skips and keeps going, and 510 ends the pass. Both actual ends are
            ' inclusive.
            If blockDistance < roundedActualStartPointDistance And blockDistance >= roundedStartPointDistance Then
                placeBlock = False
                exitLoop = False
            ElseIf blockDistance > roundedActualEndPointDistance And blockDistance <= roundedEndPointDistance Then
                placeBlock = False
                exitLoop = True
            ElseIf blockDistance >= roundedActualStartPointDistance And blockDistance <= roundedActualEndPointDistance Then
                placeBlock = True
                exitLoop = False
            ElseIf blockDistance < roundedStartPointDistance Then
                placeBlock = False
                exitLoop = False
            Else
                placeBlock = False
                exitLoop = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Puts all blocks from this call into a new selectable group named UnnamedBlockGroup, or
    ''' UnnamedBlockGroup with a number appended.
    ''' </summary>
    Private Sub Group()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim groupName As String = "UnnamedBlockGroup"

        Dim i As Integer = 0
        Dim canCreateGroup As Boolean = False

        ' The document is locked because the group dictionary is written below.
        Using lock As DocumentLock = doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction()
                Dim groupDict As DBDictionary = CType(trans.GetObject(db.GroupDictionaryId, OpenMode.ForRead), DBDictionary)

                Do
                    Try
                        If groupDict.Contains(groupName) Then
                            ed.WriteMessage("Group name already exists, trying different name..." & vbCrLf)
                            i = i + 1
                            groupName = "UnnamedBlockGroup" & i
                            canCreateGroup = False
                        Else
                            ed.WriteMessage("Found valid group name. Name: " & groupName & vbCrLf)
                            canCreateGroup = True
                            Exit Do
                        End If

                        ' The names tried are UnnamedBlockGroup and UnnamedBlockGroup1 through
                        ' UnnamedBlockGroup99. The counter moves before this check, so
                        ' UnnamedBlockGroup100 is never tested.
                        If i >= 100 Then
                            ed.WriteMessage("Could not find a suitable group name, you will have to manually create the group." & vbCrLf)
                            canCreateGroup = False
                            Exit Do
                        End If
                    Catch ex As Exception
                        ed.WriteMessage("Invalid group name, trying different name..." & vbCrLf)
                        canCreateGroup = False
                    End Try
                Loop While canCreateGroup = False

                If canCreateGroup = True Then
                    'Create a group containing the placed blocks
                    Dim blockGroup As Group = New Group("Block group with no name.", True)
                    groupDict.UpgradeOpen()
                    groupDict.SetAt(groupName, blockGroup)
                    ' The group is added to the dictionary and the transaction before any ids are
                    ' inserted, because entities can only be appended to a group that is in the
                    ' database.
                    trans.AddNewlyCreatedDBObject(blockGroup, True)

                    Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    ' An empty collection still produces a group, with no members.
                    blockGroup.InsertAt(0, objIdCollection)

                    trans.Commit()
                End If
            End Using
        End Using
    End Sub

End Class
