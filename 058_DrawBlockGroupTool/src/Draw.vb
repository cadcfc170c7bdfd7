' Places copies of up to three blocks (downstream, center, upstream) along a selected curve or
' per-role offset curves between a begin and an end point, then can gather the placed blocks into
' a new group. DrawBlocks, the only public method, copies the blocks that are set, fixes the
' travel direction, trims the span by the buffers, runs the routine named by SpacingType and, if
' enabled, calls Group. The buffer step and each routine read _direction and the trimmed ends in
' the private fields, so that order is required. Positions are distances along a curve; rotation
' follows the tangent or a fixed angle, plus a half turn in reverse travel.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports System.Math

''' <summary>
''' One instance holds one drawing job. Callers set the properties and then call DrawBlocks. The
''' private fields carry the resolved direction and points from DrawBlocks into the routines it
''' calls, so they only hold meaningful values during and after that call.
''' </summary>
Public Class Draw
#Region "Declare variables"
    ''' <summary>
    ''' BeginPoint and EndPoint after the buffer distances are applied, as points on CurveEntity.
    ''' Every spacing routine starts and stops from these or from their projections onto an offset
    ''' curve.
    ''' </summary>
    Private _actualStartingPoint As Point3d = New Point3d
    Private _actualEndingPoint As Point3d = New Point3d
    ''' <summary>
    ''' Fields with "actual" hold the trimmed start and end projected onto that role's offset curve
    ''' with GetClosestPointTo. The matching fields without "actual" hold SelectedCurveStartingPoint
    ''' and SelectedCurveEndingPoint projected the same way, which Increment passes to
    ''' PlaceBlockRules as the outer limits of the range.
    ''' </summary>
    Private _actualUpstreamOffsetStartPoint As Point3d = New Point3d
    Private _actualUpstreamOffsetEndPoint As Point3d = New Point3d
    Private _upstreamOffsetStartPoint As Point3d = New Point3d
    Private _upstreamOffsetEndPoint As Point3d = New Point3d
    Private _actualCenterOffsetStartPoint As Point3d = New Point3d
    Private _actualCenterOffsetEndPoint As Point3d = New Point3d
    Private _centerOffsetStartPoint As Point3d = New Point3d
    Private _centerOffsetEndPoint As Point3d = New Point3d
    Private _actualDownstreamOffsetStartPoint As Point3d = New Point3d
    Private _actualDownstreamOffsetEndPoint As Point3d = New Point3d
    Private _downstreamOffsetStartPoint As Point3d = New Point3d
    Private _downstreamOffsetEndPoint As Point3d = New Point3d
    ''' <summary>
    ''' Either "+" when distance along CurveEntity grows from BeginPoint toward EndPoint, or "-"
    ''' when it shrinks. DrawBlocks sets it before anything reads it, and it flips distance steps,
    ''' end tests and block angles.
    ''' </summary>
    Private _direction As String = "+"
    ''' <summary>
    ''' Ids of the blocks placed during the current DrawBlocks call. It is recreated at the start of
    ''' each call, so Group only gathers blocks from that call, and a default ObjectId is never
    ''' added.
    ''' </summary>
    Private objIdCollection As ObjectIdCollection
#End Region
#Region "Properties"
    ''' <summary>
    ''' Each of the three block roles may be Nothing. A missing downstream or upstream block is
    ''' skipped. A missing center block still has its positions worked out, because only
    ''' DrawCenterBlock checks for it.
    ''' </summary>
    Public Property UpStreamBlock As DataObject.Block
    Public Property UpstreamBlockPlacement As String
    ''' <summary>
    ''' UpstreamOffset, CenterOffset and DownstreamOffset are only read for their sign.
    ''' GetNormalAngle uses it to choose which side of the tangent a relative block is turned
    ''' toward.
    ''' </summary>
    Public Property UpstreamOffset As Double
    ''' <summary>
    ''' Distance along the curve between the center block and the upstream block. In Increment it is
    ''' also added to every pass, so passes advance by SpacingAmount plus UpstreamSpacing while an
    ''' upstream block is set.
    ''' </summary>
    Public Property UpstreamSpacing As Double
    ''' <summary>
    ''' When a role has an offset curve, its blocks are placed along that curve instead of
    ''' CurveEntity, using the trimmed ends projected onto it.
    ''' </summary>
    Public Property UpstreamBlockOffsetCurve As Curve
    Public Property CenterBlock As DataObject.Block
    Public Property CenterOffset As Double
    Public Property CenterSpacing As Double
    Public Property CenterBlockOffsetCurve As Curve
    Public Property DownstreamBlock As DataObject.Block
    Public Property DownstreamBlockPlacement As String
    Public Property DownstreamOffset As Double
    Public Property DownstreamSpacing As Double
    Public Property DownstreamBlockOffsetCurve As Curve
    Public Property BeginPoint As Point3d
    Public Property EndPoint As Point3d
    ''' <summary>
    ''' Buffers move the start or end inward along CurveEntity in the travel direction. The begin
    ''' buffer applies to Increment, Max Spacing and Once, and the end buffer only to Increment and
    ''' Max Spacing. Zero or negative values are ignored.
    ''' </summary>
    Public Property BeginPointBufferDistance As Double
    Public Property EndPointBufferDistance As Double
    ''' <summary>
    ''' Matched exactly, with case, against "Increment", "Even", "Max Spacing", "Once", "Each
    ''' Vertex" and "End Points". Any other value places nothing.
    ''' </summary>
    Public Property SpacingType As String
    ''' <summary>
    ''' The step for Increment, the fixed pitch for Even and the upper limit for Max Spacing. Those
    ''' routines write it back with a sign or with a computed pitch, so its value after DrawBlocks
    ''' can differ from what was set.
    ''' </summary>
    Public Property SpacingAmount As Double
    ''' <summary>
    ''' Lowered before matching. "relative" turns blocks to the curve normal. "perpendicular" does
    ''' the same and then adds a further quarter turn, but only for the center block. Any other
    ''' value uses Angle, given in degrees.
    ''' </summary>
    Public Property AngleOrientation As String
    Public Property Angle As Double
    ''' <summary>
    ''' JustificationBlock picks the reference block: "downstream block", "upstream block", or
    ''' otherwise the center. JustificationPlacement picks its edge: "upstream edge", "downstream
    ''' edge", or otherwise the insertion point. Both are lowered before matching, so neither may be
    ''' Nothing.
    ''' </summary>
    Public Property JustificationBlock As String
    Public Property JustificationPlacement As String
    Public Property CurveEntity As Curve
    ''' <summary>
    ''' Increment projects these onto each offset curve and uses them as the outer bounds of
    ''' PlaceBlockRules. Positions beyond the trimmed ends but inside these bounds are skipped
    ''' without ending the loop, or end it, depending on which side they fall.
    ''' </summary>
    Public Property SelectedCurveStartingPoint As Point3d
    Public Property SelectedCurveEndingPoint As Point3d
    ''' <summary>
    ''' When True, DrawBlocks finishes by putting the collected block ids into a newly named group.
    ''' </summary>
    Public Property GroupingEnabled As Boolean = False
#End Region

    Public Sub DrawBlocks()
        'Get the direction in which to move along the selected line
        'get the object ids of the inserted blocks
        objIdCollection = New ObjectIdCollection
        ' Each block that is set has CopyBlockToLocal called before any placement starts.
        If UpStreamBlock IsNot Nothing Then
            UpStreamBlock.CopyBlockToLocal()
        End If

        If CenterBlock IsNot Nothing Then
            CenterBlock.CopyBlockToLocal()
        End If

        If DownstreamBlock IsNot Nothing Then
            DownstreamBlock.CopyBlockToLocal()
        End If

        ' The direction has to be known before the start and end are resolved, because the buffer
        ' distances are applied along the travel direction.
        _direction = GetDirectionToMoveAlongSelectedObject()
        ' If the points cannot be resolved, the error is passed to the caller, and nothing is drawn
        ' or grouped.
        Try
            GetActualStartingAndEndingPoints()
        Catch ex As Exception
            Throw
        End Try

        ' Only one routine runs. An unmatched SpacingType places nothing, and Group below still
        ' runs if enabled.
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

        ' Runs after placement, so the group receives every id collected in this call.
        If GroupingEnabled = True Then
            Group()
        End If
    End Sub
    ''' <summary>
    ''' Walks a center distance along the curve. Each pass places downstream, center and upstream
    ''' blocks where PlaceBlockRules allows, and the loop ends once all three roles have passed
    ''' their end. Example: forward travel, center start 13, DownstreamSpacing 3, UpstreamSpacing 2,
    ''' SpacingAmount 10. Pass one checks 10, 13 and 15, and the center moves by 2 to 15, then by 10
    ''' to 25. Pass two checks 22, 25 and 27.
    ''' </summary>
    Private Sub DrawBlocksByIncrement()
        Dim centerPoint As Point3d = New Point3d(0.0, 0.0, 0.0)
        Dim centerDistance As Double = 0.0
        Dim downstreamPoint As Point3d = New Point3d
        Dim downstreamDistance As Double = 0.0
        Dim upstreamPoint As Point3d = New Point3d(0.0, 0.0, 0.0)
        Dim upstreamBlockDistance As Double = 0.0
        Dim firstDerivative As Vector3d = New Vector3d
        Dim blockCurve As Curve = Nothing
        Dim blockStartPoint As Point3d = New Point3d
        Dim actualBlockStartPoint As Point3d = New Point3d
        Dim blockEndPoint As Point3d = New Point3d
        Dim actualBlockEndPoint As Point3d = New Point3d

        Dim centerBlockCurve As Curve = Nothing
        Dim centerStartPoint As Point3d = New Point3d
        Dim actualCenterStartPoint As Point3d = New Point3d
        Dim centerEndPoint As Point3d = New Point3d
        Dim actualCenterEndPoint As Point3d = New Point3d

        Dim upstreamBlockCurve As Curve = Nothing
        Dim upstreamStartPoint As Point3d = New Point3d
        Dim actualUpstreamStartPoint As Point3d = New Point3d
        Dim upstreamEndPoint As Point3d = New Point3d
        Dim actualUpstreamEndPoint As Point3d = New Point3d

        ' placeXBlock is the place decision for the current pass. placeXBlockBool turns True once
        ' that role has reached its end and then stays True. The loop stops only when all three
        ' are True.
        Dim loopCounter As Boolean = True
        Dim placeDownstreamBlock As Boolean = False
        Dim placeCenterBlock As Boolean = False
        Dim placeUpstreamBlock As Boolean = False
        Dim placeDownstreamBlockBool As Boolean = False
        Dim placeCenterBlockBool As Boolean = False
        Dim placeUpstreamBlockBool As Boolean = False


        ' The Finally commits even after an exception, so blocks placed before a failure remain in
        ' the drawing.
        Using trans = Acad.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Try
                'In order to follow the selected line, the closest point to the 
                'actual start and end points are obtained.
                If Not DownstreamBlockOffsetCurve Is Nothing Then
                    _actualDownstreamOffsetStartPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
                    _actualDownstreamOffsetEndPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
                    _downstreamOffsetStartPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(SelectedCurveStartingPoint, False)
                    _downstreamOffsetEndPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(SelectedCurveEndingPoint, False)
                End If

                If Not CenterBlockOffsetCurve Is Nothing Then
                    _actualCenterOffsetStartPoint = CenterBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
                    _actualCenterOffsetEndPoint = CenterBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
                    _centerOffsetStartPoint = CenterBlockOffsetCurve.GetClosestPointTo(SelectedCurveStartingPoint, False)
                    _centerOffsetEndPoint = CenterBlockOffsetCurve.GetClosestPointTo(SelectedCurveEndingPoint, False)
                End If

                If Not UpstreamBlockOffsetCurve Is Nothing Then
                    _actualUpstreamOffsetStartPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
                    _actualUpstreamOffsetEndPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
                    _upstreamOffsetStartPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(SelectedCurveStartingPoint, False)
                    _upstreamOffsetEndPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(SelectedCurveEndingPoint, False)
                End If

                ' Called after the projections above, because the justification reads the
                ' projected start points.
                centerDistance = GetCenterBlockDistanceByBlockJustification()
                ' The property itself is overwritten with a signed step, negative in reverse
                ' travel. Only its magnitude is read, so a later call on the same instance still
                ' steps the right way.
                If _direction = "-" Then
                    SpacingAmount = -Abs(SpacingAmount)
                Else
                    SpacingAmount = Abs(SpacingAmount)
                End If

                'Determine which curve is supposed to follow.  The offset or the original line.
                'Assign the start and end points of all blocks
                If Not DownstreamBlockOffsetCurve Is Nothing Then
                    blockCurve = DownstreamBlockOffsetCurve
                    blockStartPoint = _downstreamOffsetStartPoint
                    actualBlockStartPoint = _actualDownstreamOffsetStartPoint
                    blockEndPoint = _downstreamOffsetEndPoint
                    actualBlockEndPoint = _actualDownstreamOffsetEndPoint
                Else
                    blockCurve = CurveEntity
                    blockStartPoint = SelectedCurveStartingPoint
                    actualBlockStartPoint = _actualStartingPoint
                    blockEndPoint = SelectedCurveEndingPoint
                    actualBlockEndPoint = _actualEndingPoint
                End If

                If Not CenterBlockOffsetCurve Is Nothing Then
                    centerBlockCurve = CenterBlockOffsetCurve
                    centerStartPoint = _centerOffsetStartPoint
                    actualCenterStartPoint = _actualCenterOffsetStartPoint
                    centerEndPoint = _centerOffsetEndPoint
                    actualCenterEndPoint = _actualCenterOffsetEndPoint
                Else
                    centerBlockCurve = CurveEntity
                    centerStartPoint = SelectedCurveStartingPoint
                    actualCenterStartPoint = _actualStartingPoint
                    centerEndPoint = SelectedCurveEndingPoint
                    actualCenterEndPoint = _actualEndingPoint
                End If

                If Not UpstreamBlockOffsetCurve Is Nothing Then
                    upstreamBlockCurve = UpstreamBlockOffsetCurve
                    upstreamStartPoint = _upstreamOffsetStartPoint
                    actualUpstreamStartPoint = _actualUpstreamOffsetStartPoint
                    upstreamEndPoint = _upstreamOffsetEndPoint
                    actualUpstreamEndPoint = _actualUpstreamOffsetEndPoint
                Else
                    upstreamBlockCurve = CurveEntity
                    upstreamStartPoint = SelectedCurveStartingPoint
                    actualUpstreamStartPoint = _actualStartingPoint
                    upstreamEndPoint = SelectedCurveEndingPoint
                    actualUpstreamEndPoint = _actualEndingPoint
                End If

                'Loop until the block placement gets to the end point of the line.
                Do While loopCounter

                    Try
                        ' Draw the downstream block placement
                        If Not DownstreamBlock Is Nothing Then
                            ' The downstream block sits behind the center in the travel direction:
                            ' below it in forward travel, above it in reverse.
                            If placeDownstreamBlockBool = False Then
                                If _direction = "-" Then
                                    downstreamDistance = centerDistance + DownstreamSpacing
                                Else
                                    downstreamDistance = centerDistance - DownstreamSpacing
                                End If
                                ' Sets both flags by reference. A block is drawn only when its
                                ' rounded distance lies within the trimmed range on its own curve.
                                PlaceBlockRules(downstreamDistance, blockCurve, blockStartPoint, actualBlockStartPoint, _
                                                blockEndPoint, actualBlockEndPoint, placeDownstreamBlock, placeDownstreamBlockBool)
                                If placeDownstreamBlock = True Then
                                    downstreamPoint = blockCurve.GetPointAtDist(downstreamDistance)
                                    firstDerivative = blockCurve.GetFirstDerivative(downstreamPoint)
                                    DrawDownstreamBlock(downstreamPoint, firstDerivative)
                                End If
                            Else
                                placeDownstreamBlockBool = True
                            End If
                        Else
                            placeDownstreamBlockBool = True
                        End If

                        ' Draw the center block placement
                        If placeCenterBlockBool = False Then
                            ' The center role is tested even when CenterBlock is Nothing, because
                            ' its exit flag is needed to end the loop. In that case
                            ' DrawCenterBlock returns without drawing.
                            PlaceBlockRules(centerDistance, centerBlockCurve, centerStartPoint, actualCenterStartPoint, _
                                       centerEndPoint, actualCenterEndPoint, placeCenterBlock, placeCenterBlockBool)
                            If placeCenterBlock = True Then
                                centerPoint = centerBlockCurve.GetPointAtDist(centerDistance)
                                firstDerivative = centerBlockCurve.GetFirstDerivative(centerPoint)
                                DrawCenterBlock(centerPoint, firstDerivative)
                            End If
                        Else
                            placeCenterBlockBool = True
                        End If

                        ' Draw the upstream block placement
                        If Not UpStreamBlock Is Nothing Then
                            If placeUpstreamBlockBool = False Then
                                ' The upstream block sits ahead of the center: above it in forward
                                ' travel, below it in reverse.
                                If _direction = "-" Then
                                    upstreamBlockDistance = centerDistance - UpstreamSpacing
                                Else
                                    upstreamBlockDistance = centerDistance + UpstreamSpacing
                                End If
                                PlaceBlockRules(upstreamBlockDistance, upstreamBlockCurve, upstreamStartPoint, actualUpstreamStartPoint, _
                                                upstreamEndPoint, actualUpstreamEndPoint, placeUpstreamBlock, placeUpstreamBlockBool)
                                If placeUpstreamBlock = True Then
                                    upstreamPoint = upstreamBlockCurve.GetPointAtDist(upstreamBlockDistance)
                                    firstDerivative = upstreamBlockCurve.GetFirstDerivative(upstreamPoint)
                                    DrawUpstreamBlock(upstreamPoint, firstDerivative)
                                End If

                                ' The extra UpstreamSpacing step happens only while the upstream
                                ' role is active. Once it has exited, passes advance by
                                ' SpacingAmount alone.
                                If _direction = "-" Then
                                    centerDistance = centerDistance - UpstreamSpacing
                                Else
                                    centerDistance = centerDistance + UpstreamSpacing
                                End If
                            Else
                                placeUpstreamBlockBool = True
                            End If
                        Else
                            placeUpstreamBlockBool = True
                        End If

                        ' SpacingAmount already carries the travel sign from above, so one
                        ' addition serves both directions.
                        centerDistance = centerDistance + SpacingAmount

                        ' Comparison binds tighter than And, so this is True only when all three
                        ' exit flags are True.
                        If placeDownstreamBlockBool And placeCenterBlockBool And placeUpstreamBlockBool = True Then
                            loopCounter = False
                        End If
                    Catch ex As Exception
                        ' Only the message is carried into the new exception. The original
                        ' exception type is not passed along as an inner exception.
                        Throw New System.Exception(String.Format("Unable to draw blocks by increment.  Error Message: {0}", ex.Message))
                    End Try
                Loop
            Catch ex As System.Exception
                Throw (ex)
            Finally
                ' Commit the changes
                trans.Commit()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Places only center blocks at exactly SpacingAmount apart and splits the leftover evenly
    ''' between both ends. Buffers do not apply in this mode. Example: a span of 25 with
    ''' SpacingAmount 10 gives 2 whole spacings, 3 blocks and a remainder of 5. The first block sits
    ''' 2.5 from the start, so blocks land at 2.5, 12.5 and 22.5, leaving 2.5 at each end.
    ''' </summary>
    Private Sub DrawBlocksEven()
        'Draw the blocks along the selected line at an even distance
        'based on the even distance between the first and last block
        Dim centerPoint As Point3d = New Point3d
        Dim centerDistancebetweenBlocks As Double = 0.0
        Using trans = Acad.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Try
                Dim blockCurve As Curve = Nothing
                Dim firstDerivative As Vector3d = New Vector3d
                Dim evenCenterStartPoint As Point3d = New Point3d
                Dim evenCenterEndPoint As Point3d = New Point3d

                ' Projects the trimmed ends onto the offset curves that are set. The center curve
                ' choice below reads those projections.
                GetOffsetsStartAndEndPoints()

                'which curve is supposed to follow. the offset or the line
                If Not CenterBlockOffsetCurve Is Nothing Then
                    blockCurve = CenterBlockOffsetCurve
                    evenCenterStartPoint = _actualCenterOffsetStartPoint
                    evenCenterEndPoint = _actualCenterOffsetEndPoint
                Else
                    blockCurve = CurveEntity
                    evenCenterStartPoint = _actualStartingPoint
                    evenCenterEndPoint = _actualEndingPoint
                End If

                ' The length is the span between the start and end points along the curve. The
                ' first block is then offset from evenCenterStartPoint.
                Dim distanceBetweenPoints As Double = Abs(blockCurve.GetDistAtPoint(evenCenterEndPoint) - blockCurve.GetDistAtPoint(evenCenterStartPoint))
                ' Fix truncates, so the count only includes whole spacings that fit. A zero
                ' SpacingAmount makes this conversion overflow, and that exception is rethrown
                ' after the commit.
                Dim numberOfBlocks As Int32 = CInt(Fix(distanceBetweenPoints / SpacingAmount))
                Dim numberOfBlocksToPlace As Int32 = numberOfBlocks + 1

                'Find the distance between the actual starting point and first block
                Dim remainder = distanceBetweenPoints - (numberOfBlocks * SpacingAmount)
                Dim distanceToFirstBlock = remainder / 2

                ' In reverse, both the step and the first offset are negated so distances fall
                ' from the start. SpacingAmount keeps the negated value after the call.
                If _direction = "-" Then
                    SpacingAmount = SpacingAmount * -1
                    distanceToFirstBlock = distanceToFirstBlock * -1
                End If

                ' Counting begins at the start's own distance on the chosen curve, not at zero.
                centerDistancebetweenBlocks = blockCurve.GetDistAtPoint(evenCenterStartPoint)
                centerDistancebetweenBlocks = centerDistancebetweenBlocks + distanceToFirstBlock

                'Place the center blocks
                For i As Integer = 1 To numberOfBlocksToPlace
                    centerPoint = blockCurve.GetPointAtDist(centerDistancebetweenBlocks)
                    firstDerivative = blockCurve.GetFirstDerivative(centerPoint)
                    DrawCenterBlock(centerPoint, firstDerivative)
                    centerDistancebetweenBlocks = centerDistancebetweenBlocks + SpacingAmount
                Next
            Catch ex As System.Exception
                Throw (ex)
            Finally
                trans.Commit()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Places center blocks at an even pitch no larger than SpacingAmount, from the trimmed start
    ''' to the trimmed end. Example: a span of 25 with a maximum of 10 gives 25 / 3, about 8.333,
    ''' with blocks at 0, 8.333, 16.667 and 25 from the start. A span of 30 keeps the pitch at
    ''' exactly 10.
    ''' </summary>
    Private Sub DrawBlocksByMaxSpacing()
        Dim centerPoint As Point3d = New Point3d
        Dim centerDistance As Double = 0.0
        Using trans = Acad.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Try
                Dim blockCurve As Curve = Nothing
                Dim centerBlockEndPoint As Point3d = New Point3d
                Dim centerBlockStartPoint As Point3d = New Point3d
                Dim firstDerivative As Vector3d = New Vector3d
                Dim loopCounter As Boolean = True
                Dim newCenterDistancebetweenBlocks As Double = 0.0

                ' The offset projections of the trimmed ends must be current before the curve and
                ' its start and end points are chosen.
                GetOffsetsStartAndEndPoints()

                'Determine which curve is supposed to follow.  The offset or the original line.
                If Not CenterBlockOffsetCurve Is Nothing Then
                    blockCurve = CenterBlockOffsetCurve
                    centerBlockStartPoint = _actualCenterOffsetStartPoint
                    centerBlockEndPoint = _actualCenterOffsetEndPoint
                Else
                    blockCurve = CurveEntity
                    centerBlockStartPoint = _actualStartingPoint
                    centerBlockEndPoint = _actualEndingPoint
                End If

                ' The first block is drawn on the trimmed start itself.
                centerDistance = blockCurve.GetDistAtPoint(centerBlockStartPoint)

                'Begin calculating and placement of blocks by even spacing.
                If _direction = "-" Then
                    ' Both directions divide the span between the start and end points.
                    ' SpacingAmount is replaced by the computed spacing.
                    SpacingAmount = GetEvenSpaceBetweenBlocks(Abs(blockCurve.GetDistAtPoint(centerBlockEndPoint) - blockCurve.GetDistAtPoint(centerBlockStartPoint)))
                    ' The computed pitch is made negative so the distance falls toward the end.
                    SpacingAmount = SpacingAmount * -1
                Else
                    SpacingAmount = GetEvenSpaceBetweenBlocks(Abs(blockCurve.GetDistAtPoint(centerBlockEndPoint) - blockCurve.GetDistAtPoint(centerBlockStartPoint)))
                End If

                'Iterate through each of the points and draw them.
                Do While loopCounter
                    'To draw a new block along the segment if maxspacing has been reached
                    If _direction = "-" Then
                        ' In reverse the span is finished once the distance drops below the end's
                        ' distance.
                        If centerDistance < blockCurve.GetDistAtPoint(centerBlockEndPoint) Then
                            ' The last step overshot the end. A block goes on the end only if the
                            ' previous block sat short of it and within one pitch. If the previous
                            ' block already landed on the end, the first test fails and no second
                            ' block is drawn there.
                            If blockCurve.GetDistAtPoint(centerBlockEndPoint) < newCenterDistancebetweenBlocks And blockCurve.GetDistAtPoint(centerBlockEndPoint) > centerDistance Then
                                If blockCurve.GetDistAtPoint(centerBlockEndPoint) - newCenterDistancebetweenBlocks >= SpacingAmount Then
                                    firstDerivative = blockCurve.GetFirstDerivative(centerBlockEndPoint)
                                    DrawCenterBlock(centerBlockEndPoint, firstDerivative)
                                End If
                            End If
                            'break out of the loop
                            loopCounter = False
                        Else
                            centerPoint = blockCurve.GetPointAtDist(centerDistance)
                            firstDerivative = blockCurve.GetFirstDerivative(centerPoint)
                            DrawCenterBlock(centerPoint, firstDerivative)
                        End If
                    Else
                        ' Forward mirror of the reverse test: finished once the distance passes
                        ' the end, with the same single end block rule.
                        If centerDistance > blockCurve.GetDistAtPoint(centerBlockEndPoint) Then
                            If blockCurve.GetDistAtPoint(centerBlockEndPoint) > newCenterDistancebetweenBlocks And blockCurve.GetDistAtPoint(centerBlockEndPoint) < centerDistance Then
                                If blockCurve.GetDistAtPoint(centerBlockEndPoint) - newCenterDistancebetweenBlocks <= SpacingAmount Then
                                    firstDerivative = blockCurve.GetFirstDerivative(centerBlockEndPoint)
                                    DrawCenterBlock(centerBlockEndPoint, firstDerivative)
                                End If
                            End If
                            'break out of loop
                            loopCounter = False
                        Else
                            centerPoint = blockCurve.GetPointAtDist(centerDistance)
                            firstDerivative = blockCurve.GetFirstDerivative(centerPoint)
                            DrawCenterBlock(centerPoint, firstDerivative)
                        End If
                    End If

                    ' Keeps the last tested distance so the overshoot check can compare the end
                    ' against it.
                    newCenterDistancebetweenBlocks = centerDistance

                    'To iterate through each point along the segment
                    centerDistance = centerDistance + SpacingAmount
                Loop ' continue while loop for next set of lines
            Catch ex As Exception
                ' Only the message survives the wrap. The commit in Finally still runs first.
                Throw New System.Exception(String.Format("Error drawing blocks with max spacing.  Error Message: {0}", ex.Message))
            Finally
                trans.Commit()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Places at most one downstream, one center and one upstream block, using the same offsets as
    ''' one pass of Increment. A block is skipped when its distance is negative or not strictly before
    ''' the end distance in the travel direction, so a block exactly on the end is not drawn.
    ''' </summary>
    Private Sub DrawBlocksOnce()
        Dim upstreamPoint As Point3d = New Point3d
        Dim upstreamBlockDistance As Double = 0.0
        Dim centerPoint As Point3d = New Point3d
        Dim centerDistance As Double = 0.0
        Dim downstreamPoint As Point3d = New Point3d
        Dim downstreamDistance As Double = 0.0
        Dim firstDerivative As Vector3d = New Vector3d
        Using trans = Acad.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Try
                'To follow the selected line, the closest point to the 
                'actual start and end points are obtained.
                If Not DownstreamBlockOffsetCurve Is Nothing Then
                    _actualDownstreamOffsetStartPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
                    _actualDownstreamOffsetEndPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
                End If

                If Not CenterBlockOffsetCurve Is Nothing Then
                    _actualCenterOffsetStartPoint = CenterBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
                    _actualCenterOffsetEndPoint = CenterBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
                End If

                If Not UpstreamBlockOffsetCurve Is Nothing Then
                    _actualUpstreamOffsetStartPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
                    _actualUpstreamOffsetEndPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
                End If

                ' The center start is taken from the projected ends set just above, as in
                ' Increment. The downstream and upstream distances then follow from it. Example:
                ' forward travel, center 13, end 14, UpstreamSpacing 2 and DownstreamSpacing 3.
                ' Downstream at 10 and the center at 13 are drawn. Upstream at 15 is not before 14
                ' and is skipped.
                centerDistance = GetCenterBlockDistanceByBlockJustification()

                If Not DownstreamBlock Is Nothing Then
                    If _direction = "-" Then
                        downstreamDistance = centerDistance + DownstreamSpacing
                    Else
                        downstreamDistance = centerDistance - DownstreamSpacing
                    End If

                    ' Distances below zero lie before the curve start and are skipped. Each end
                    ' test uses the trimmed end projected onto whichever curve that role follows.
                    If downstreamDistance >= 0.0 Then
                        If Not DownstreamBlockOffsetCurve Is Nothing Then
                            If IsBeforeEnd(downstreamDistance, DownstreamBlockOffsetCurve.GetDistAtPoint(_actualDownstreamOffsetEndPoint)) Then
                                downstreamPoint = DownstreamBlockOffsetCurve.GetPointAtDist(downstreamDistance)
                                firstDerivative = DownstreamBlockOffsetCurve.GetFirstDerivative(downstreamPoint)
                                DrawDownstreamBlock(downstreamPoint, firstDerivative)
                            End If
                        Else
                            If IsBeforeEnd(downstreamDistance, CurveEntity.GetDistAtPoint(_actualEndingPoint)) Then
                                downstreamPoint = CurveEntity.GetPointAtDist(downstreamDistance)
                                firstDerivative = CurveEntity.GetFirstDerivative(downstreamPoint)
                                DrawDownstreamBlock(downstreamPoint, firstDerivative)
                            End If
                        End If
                    End If
                End If

                ' The center is tested even without a CenterBlock, in which case DrawCenterBlock
                ' returns without drawing.
                If centerDistance >= 0.0 Then
                    If Not CenterBlockOffsetCurve Is Nothing Then
                        If IsBeforeEnd(centerDistance, CenterBlockOffsetCurve.GetDistAtPoint(_actualCenterOffsetEndPoint)) Then
                            centerPoint = CenterBlockOffsetCurve.GetPointAtDist(centerDistance)
                            firstDerivative = CenterBlockOffsetCurve.GetFirstDerivative(centerPoint)
                            DrawCenterBlock(centerPoint, firstDerivative)
                        End If
                    Else
                        If IsBeforeEnd(centerDistance, CurveEntity.GetDistAtPoint(_actualEndingPoint)) Then
                            centerPoint = CurveEntity.GetPointAtDist(centerDistance)
                            firstDerivative = CurveEntity.GetFirstDerivative(centerPoint)
                            DrawCenterBlock(centerPoint, firstDerivative)
                        End If
                    End If
                End If


                If Not UpStreamBlock Is Nothing Then
                    If _direction = "-" Then
                        upstreamBlockDistance = centerDistance - UpstreamSpacing
                    Else
                        upstreamBlockDistance = centerDistance + UpstreamSpacing
                    End If

                    ' Same rule as the downstream block: a non-negative distance that is strictly
                    ' before the end in the travel direction.
                    If upstreamBlockDistance >= 0.0 Then
                        If Not UpstreamBlockOffsetCurve Is Nothing Then
                            If IsBeforeEnd(upstreamBlockDistance, UpstreamBlockOffsetCurve.GetDistAtPoint(_actualUpstreamOffsetEndPoint)) Then
                                upstreamPoint = UpstreamBlockOffsetCurve.GetPointAtDist(upstreamBlockDistance)
                                firstDerivative = UpstreamBlockOffsetCurve.GetFirstDerivative(upstreamPoint)
                                DrawUpstreamBlock(upstreamPoint, firstDerivative)
                            End If
                        Else
                            If IsBeforeEnd(upstreamBlockDistance, CurveEntity.GetDistAtPoint(_actualEndingPoint)) Then
                                upstreamPoint = CurveEntity.GetPointAtDist(upstreamBlockDistance)
                                firstDerivative = CurveEntity.GetFirstDerivative(upstreamPoint)
                                DrawUpstreamBlock(upstreamPoint, firstDerivative)
                            End If
                        End If
                    End If
                End If
            Catch ex As System.Exception
                Throw New System.Exception(String.Format("Error drawing blocks once.  Error Message: {0}", ex.Message))
            Finally
                trans.Commit()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Places a center block on each vertex of the curve the center follows. Begin and end points
    ''' and buffers play no part here. Two levels of exception handling mean a failure is committed
    ''' first and then rethrown with a vertex-specific message.
    ''' </summary>
    Private Sub DrawBlocksOnEachVertex()
        Try
            Using trans = Acad.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
                Try
                    Dim eachVertexBlockCurve As Curve = Nothing

                    'Determine which curve to use (offset or line)
                    If Not CenterBlockOffsetCurve Is Nothing Then
                        eachVertexBlockCurve = CenterBlockOffsetCurve
                    Else
                        eachVertexBlockCurve = CurveEntity
                    End If

                    ' Only a lightweight Polyline has vertices read here. Any other curve type
                    ' leaves the cast Nothing, and nothing is drawn, with no error raised.
                    Dim objpline As Polyline = TryCast(eachVertexBlockCurve, Polyline)
                    If Not objpline Is Nothing Then
                        'Draw the blocks at each vertex point.
                        For i As Integer = 0 To objpline.NumberOfVertices - 1
                            ' Indexes run from 0 to NumberOfVertices - 1. The tangent is taken at
                            ' each vertex point, so rotation follows the curve at that vertex.
                            Dim centerPoint As Point3d = objpline.GetPoint3dAt(i)
                            Dim firstDerivative As Vector3d = eachVertexBlockCurve.GetFirstDerivative(centerPoint)
                            DrawCenterBlock(centerPoint, firstDerivative)
                        Next
                    End If
                Catch ex As System.Exception
                    Throw (ex)
                Finally
                    trans.Commit()
                End Try
            End Using
        Catch ex As System.Exception
            Throw New System.Exception(String.Format("Unable to draw block on each vertex.  Error Message: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Places a center block at the chosen curve's own StartPoint and EndPoint, ignoring
    ''' BeginPoint, EndPoint and the buffers. On a closed curve both blocks land at the same spot.
    ''' </summary>
    Private Sub DrawBlocksOnEndPoints()
        Try
            Using trans = Acad.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
                Try
                    Dim centerBlockCurve As Curve = Nothing
                    Dim firstDerivative As Vector3d = New Vector3d

                    ' Uses the center offset curve when one is set, otherwise CurveEntity itself.
                    If Not CenterBlockOffsetCurve Is Nothing Then
                        centerBlockCurve = CenterBlockOffsetCurve
                    Else
                        centerBlockCurve = CurveEntity
                    End If
                    ' The tangent at each end sets that block's rotation through DrawCenterBlock,
                    ' including the half turn in reverse travel.
                    firstDerivative = centerBlockCurve.GetFirstDerivative(centerBlockCurve.StartPoint)
                    DrawCenterBlock(centerBlockCurve.StartPoint, firstDerivative)

                    firstDerivative = centerBlockCurve.GetFirstDerivative(centerBlockCurve.EndPoint)
                    DrawCenterBlock(centerBlockCurve.EndPoint, firstDerivative)
                Catch ex As System.Exception
                    Throw New System.Exception(String.Format("Unable to draw blocks on end points.  Error Message: {0}", ex.Message))
                Finally
                    trans.Commit()
                End Try
            End Using
        Catch ex As System.Exception
            Throw (ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves the trimmed span on CurveEntity from BeginPoint, EndPoint and the buffers, reading
    ''' _direction. Example: BeginPoint at distance 10 with a begin buffer of 2 gives a start at 12
    ''' in forward travel and 8 in reverse. EndPoint at 40 with an end buffer of 3 gives 37 forward
    ''' and 43 reverse. Any failure comes back wrapped with the message below.
    ''' </summary>
    Private Sub GetActualStartingAndEndingPoints()
        Using trans = Acad.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Try
                ' With no CurveEntity, both fields keep whatever values they held before.
                If Not CurveEntity Is Nothing Then
                    ' A negative distance sends the start to SelectedCurveStartingPoint instead.
                    If CurveEntity.GetDistAtPoint(BeginPoint) >= 0 Then
                        _actualStartingPoint = BeginPoint
                    Else
                        _actualStartingPoint = SelectedCurveStartingPoint
                    End If

                    ' The begin buffer moves the start forward along the travel direction. Even
                    ' and the vertex and end-point modes are not trimmed.
                    If BeginPointBufferDistance > 0.0 AndAlso (SpacingType = "Increment" Or SpacingType = "Max Spacing" Or SpacingType = "Once") Then
                        Dim startPointDistance As Double = CurveEntity.GetDistAtPoint(_actualStartingPoint)
                        If _direction = "-" Then
                            startPointDistance = startPointDistance - BeginPointBufferDistance
                        Else
                            startPointDistance = startPointDistance + BeginPointBufferDistance
                        End If
                        _actualStartingPoint = CurveEntity.GetPointAtDist(startPointDistance)
                    End If

                    ' A negative distance sends the end to SelectedCurveEndingPoint instead.
                    If CurveEntity.GetDistAtPoint(EndPoint) >= 0 Then
                        _actualEndingPoint = EndPoint
                    Else
                        _actualEndingPoint = SelectedCurveEndingPoint
                    End If

                    ' The end buffer pulls the end back against the travel direction. Once is not
                    ' listed here, so it keeps the untrimmed end.
                    If EndPointBufferDistance > 0.0 AndAlso (SpacingType = "Increment" Or SpacingType = "Max Spacing") Then
                        Dim endPointDistance As Double = CurveEntity.GetDistAtPoint(_actualEndingPoint)
                        If _direction = "-" Then
                            endPointDistance = endPointDistance + EndPointBufferDistance
                        Else
                            endPointDistance = endPointDistance - EndPointBufferDistance
                        End If
                        _actualEndingPoint = CurveEntity.GetPointAtDist(endPointDistance)
                    End If
                End If
            Catch ex As System.Exception
                Throw New System.Exception("Cannot find actual starting and ending points. Error Message: " & ex.Message)
            Finally
                trans.Commit()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Projects the trimmed start and end onto each offset curve that is set, for Even and Max
    ''' Spacing. Unlike the setup in Increment, it leaves the selected-curve projections untouched.
    ''' </summary>
    Private Sub GetOffsetsStartAndEndPoints()
        'Get the actual start and end points for each of the offsets
        If Not UpstreamBlockOffsetCurve Is Nothing Then
            _actualUpstreamOffsetStartPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
            _actualUpstreamOffsetEndPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
        End If

        If Not CenterBlockOffsetCurve Is Nothing Then
            _actualCenterOffsetStartPoint = CenterBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
            _actualCenterOffsetEndPoint = CenterBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
        End If

        If Not DownstreamBlockOffsetCurve Is Nothing Then
            _actualDownstreamOffsetStartPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(_actualStartingPoint, False)
            _actualDownstreamOffsetEndPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(_actualEndingPoint, False)
        End If
    End Sub
    ''' <summary>
    ''' Compares the distances of BeginPoint and EndPoint along CurveEntity. Equal distances give
    ''' "+".
    ''' </summary>
    Private Function GetDirectionToMoveAlongSelectedObject() As String
        'if spacinglocation start and end point of the entity's distance are higher or lower
        Dim startDistance As Double = 0.0
        Dim endDistance As Double = 0.0
        Dim direction As String = "+"


        startDistance = CurveEntity.GetDistAtPoint(BeginPoint)
        endDistance = CurveEntity.GetDistAtPoint(EndPoint)

        ' Example: BeginPoint at 40 and EndPoint at 10 give "-", so later steps subtract distance.
        If startDistance > endDistance Then
            direction = "-"
        End If

        Return direction

    End Function
    ''' <summary>
    ''' Receives the tangent angle already negated by the caller and returns an angle at a right
    ''' angle to the tangent, on the side picked by the offset sign. Example: a tangent along +Y
    ''' (π/2, passed in as -π/2) gives 0 for a non-negative offset and π for a negative one.
    ''' </summary>
    Private Function GetNormalAngle(ByVal offset As Double, ByVal rotation As Double) As Double
        If offset >= 0 Then
            rotation = Math.PI / 2.0 - rotation - Math.PI
        Else
            rotation = Math.PI / 2 - rotation
        End If
        Return rotation
    End Function
    ''' <summary>
    ''' Subtracts π/2 for either offset sign. After GetNormalAngle, a tangent angle t becomes t - π
    ''' for a non-negative offset and t for a negative one, so perpendicular center blocks line up
    ''' with the tangent.
    ''' </summary>
    Private Function MakePerpendicular(ByVal offset As Double, ByVal rotation As Double) As Double
        If offset >= 0 Then
            rotation = rotation - (Math.PI / 2.0)
        Else
            rotation = rotation - (Math.PI / 2.0)
        End If

        Return rotation
    End Function
    ''' <summary>
    ''' Divides the span into whole intervals no longer than SpacingAmount. If the span is an exact
    ''' multiple, the pitch is SpacingAmount itself. Otherwise one more interval is added. Example:
    ''' 30 with 10 gives 30 / 3 = 10, and 25 with 10 gives 25 / 3, about 8.333.
    ''' </summary>
    Private Function GetEvenSpaceBetweenBlocks(ByVal totalDistance As Double) As Double
        Dim evenDistance As Double = 0
        ' Mod on Doubles is exact only when the span divides evenly. Any remainder takes the
        ' branch that adds one interval.
        If totalDistance Mod SpacingAmount = 0 Then
            evenDistance = totalDistance / Fix((totalDistance / SpacingAmount))
        Else
            evenDistance = totalDistance / (Fix((totalDistance / SpacingAmount)) + 1)
        End If

        Return evenDistance
    End Function
    ''' <summary>
    ''' True when distance has not reached endDistance in the travel direction.
    ''' </summary>
    Private Function IsBeforeEnd(ByVal distance As Double, ByVal endDistance As Double) As Boolean
        ' Example: in reverse, distance 8 against an end of 5 is before the end. A distance equal
        ' to the end is not before it in either direction.
        If _direction = "-" Then
            Return distance > endDistance
        End If
        Return distance < endDistance
    End Function
    ''' <summary>
    ''' Returns the center block's distance along its curve. The downstream and upstream blocks are
    ''' then placed relative to it. Justifying by the downstream block adds DownstreamSpacing to
    ''' that block's reference distance in forward travel and subtracts it in reverse; justifying by
    ''' the upstream block subtracts UpstreamSpacing.
    ''' Example: start at 10, DownstreamSpacing 3 and no edge give a center of 13, which in forward
    ''' travel puts the downstream block back at 10.
    ''' </summary>
    Private Function GetCenterBlockDistanceByBlockJustification() As Double
        'Get the center block location and use it as the starting point for downstream and upstream
        'block placements
        Dim downstreamJustificationPoint As Point3d
        Dim upstreamJustificationPoint As Point3d
        Dim downstreamJustificationDistance As Double = 0.0
        Dim centerJustificationDistance As Double = 0.0
        Dim upstreamJustificationDistance As Double = 0.0

        ' Any value other than the two named blocks justifies by the center block.
        Select Case JustificationBlock.ToLower
            Case "downstream block"
                Select Case JustificationPlacement.ToLower
                    ' "upstream edge" steps back from the start by the block's max-extent
                    ' distance, and "downstream edge" steps forward by its min-extent distance.
                    ' Any other placement uses the projected start itself.
                    Case "upstream edge"
                        'find the downstream block max point
                        If Not DownstreamBlockOffsetCurve Is Nothing Then
                            Try
                                downstreamJustificationDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(_actualDownstreamOffsetStartPoint) - _
                                    DownstreamBlock.BlockExtentsDistanceToMaxPointFromOrigin
                                downstreamJustificationPoint = DownstreamBlockOffsetCurve.GetPointAtDist(downstreamJustificationDistance)
                            Catch
                            End Try

                            centerJustificationDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(downstreamJustificationPoint) + DownstreamSpacing
                        Else
                            Try
                                downstreamJustificationDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) - _
                                    DownstreamBlock.BlockExtentsDistanceToMaxPointFromOrigin
                                downstreamJustificationPoint = CurveEntity.GetPointAtDist(CurveEntity.GetDistAtPoint(_actualStartingPoint) - _
                                    DownstreamBlock.BlockExtentsDistanceToMaxPointFromOrigin)
                            Catch
                            End Try
                            centerJustificationDistance = CurveEntity.GetDistAtPoint(downstreamJustificationPoint) + DownstreamSpacing
                        End If

                    Case "downstream edge"
                        'find the downstream block min point
                        If Not DownstreamBlockOffsetCurve Is Nothing Then
                            downstreamJustificationDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(_actualDownstreamOffsetStartPoint) + _
                                DownstreamBlock.BlockExtentsDistanceToMinPointFromOrigin
                            downstreamJustificationPoint = DownstreamBlockOffsetCurve.GetPointAtDist(downstreamJustificationDistance)
                            centerJustificationDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(downstreamJustificationPoint) + DownstreamSpacing
                        Else
                            downstreamJustificationDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) + DownstreamBlock.BlockExtentsDistanceToMinPointFromOrigin
                            downstreamJustificationPoint = CurveEntity.GetPointAtDist(downstreamJustificationDistance)
                            centerJustificationDistance = CurveEntity.GetDistAtPoint(downstreamJustificationPoint) + DownstreamSpacing
                        End If
                    Case Else
                        If Not DownstreamBlockOffsetCurve Is Nothing Then
                            downstreamJustificationPoint = _actualDownstreamOffsetStartPoint
                            centerJustificationDistance = DownstreamBlockOffsetCurve.GetDistAtPoint(downstreamJustificationPoint) + DownstreamSpacing
                        Else
                            downstreamJustificationPoint = _actualStartingPoint
                            centerJustificationDistance = CurveEntity.GetDistAtPoint(downstreamJustificationPoint) + DownstreamSpacing
                        End If
                End Select
                ' In reverse travel the downstream block trails at the larger distance, so the
                ' center sits DownstreamSpacing below the reference rather than above it.
                If _direction = "-" Then
                    ' Example: reverse travel, reference 40, DownstreamSpacing 3. The center is 43
                    ' - 6 = 37, and Increment then puts the downstream block at 37 + 3 = 40, back
                    ' on the reference.
                    centerJustificationDistance = centerJustificationDistance - 2 * DownstreamSpacing
                End If
            Case "upstream block"
                Select Case JustificationPlacement.ToLower
                    Case "upstream edge"
                        'find the upstream block max point
                        If Not UpstreamBlockOffsetCurve Is Nothing Then
                            Try
                                upstreamJustificationDistance = UpstreamBlockOffsetCurve.GetDistAtPoint(_actualUpstreamOffsetStartPoint) - _
                                    UpStreamBlock.BlockExtentsDistanceToMaxPointFromOrigin
                            Catch
                            End Try
                            ' Upstream justification puts the center UpstreamSpacing below the
                            ' reference, with no reverse adjustment. In forward travel, Increment
                            ' then places the upstream block at center + UpstreamSpacing, back on
                            ' the reference.
                            centerJustificationDistance = upstreamJustificationDistance - UpstreamSpacing
                        Else
                            Try
                                upstreamJustificationDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) - _
                                    UpStreamBlock.BlockExtentsDistanceToMaxPointFromOrigin
                            Catch
                            End Try
                            centerJustificationDistance = upstreamJustificationDistance - UpstreamSpacing
                        End If
                    Case "downstream edge"
                        'find the upstream block min point
                        If Not UpstreamBlockOffsetCurve Is Nothing Then
                            upstreamJustificationDistance = UpstreamBlockOffsetCurve.GetDistAtPoint(_actualUpstreamOffsetStartPoint) + _
                                UpStreamBlock.BlockExtentsDistanceToMinPointFromOrigin
                            upstreamJustificationPoint = UpstreamBlockOffsetCurve.GetPointAtDist(upstreamJustificationDistance)
                            centerJustificationDistance = UpstreamBlockOffsetCurve.GetDistAtPoint(upstreamJustificationPoint) - UpstreamSpacing
                        Else
                            upstreamJustificationDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) + UpStreamBlock.BlockExtentsDistanceToMinPointFromOrigin
                            upstreamJustificationPoint = CurveEntity.GetPointAtDist(upstreamJustificationDistance)
                            centerJustificationDistance = CurveEntity.GetDistAtPoint(upstreamJustificationPoint) - UpstreamSpacing
                        End If
                    Case Else
                        If Not UpstreamBlockOffsetCurve Is Nothing Then
                            upstreamJustificationPoint = _actualUpstreamOffsetStartPoint
                            centerJustificationDistance = UpstreamBlockOffsetCurve.GetDistAtPoint(upstreamJustificationPoint) - UpstreamSpacing
                        Else
                            upstreamJustificationPoint = _actualStartingPoint
                            centerJustificationDistance = CurveEntity.GetDistAtPoint(upstreamJustificationPoint) - UpstreamSpacing
                        End If
                End Select
            Case Else
                Select Case JustificationPlacement.ToLower
                    Case "upstream edge"
                        'find the center block max point
                        If Not CenterBlockOffsetCurve Is Nothing Then
                            Try
                                ' Example: a trimmed start at 10 and a max-extent distance of 1.5
                                ' give a center start of 8.5.
                                centerJustificationDistance = CenterBlockOffsetCurve.GetDistAtPoint(_actualCenterOffsetStartPoint) - _
                                    CenterBlock.BlockExtentsDistanceToMaxPointFromOrigin
                            Catch
                            End Try
                        Else
                            Try
                                centerJustificationDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) - _
                                    CenterBlock.BlockExtentsDistanceToMaxPointFromOrigin
                            Catch
                            End Try
                        End If
                    Case "downstream edge"
                        'find the center block min point
                        If Not CenterBlockOffsetCurve Is Nothing Then
                            centerJustificationDistance = CenterBlockOffsetCurve.GetDistAtPoint(_actualCenterOffsetStartPoint) + _
                                CenterBlock.BlockExtentsDistanceToMinPointFromOrigin
                        Else
                            ' Example: a trimmed start at 10 and a min-extent distance of 1.5 give
                            ' a center start of 11.5.
                            centerJustificationDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint) + CenterBlock.BlockExtentsDistanceToMinPointFromOrigin
                        End If
                    Case Else
                        If Not CenterBlockOffsetCurve Is Nothing Then
                            centerJustificationDistance = CenterBlockOffsetCurve.GetDistAtPoint(_actualCenterOffsetStartPoint)
                        Else
                            centerJustificationDistance = CurveEntity.GetDistAtPoint(_actualStartingPoint)
                        End If
                End Select
        End Select


        Return centerJustificationDistance

    End Function
    ''' <summary>
    ''' Turns the tangent into a rotation, inserts the downstream block and records its id. Atan2
    ''' gives the tangent angle, which is negated before GetNormalAngle. Only "relative" is honoured
    ''' here, and any other orientation uses Angle. Example: Angle 90 gives π/2, or 3π/2 in reverse
    ''' travel.
    ''' </summary>
    Private Sub DrawDownstreamBlock(ByVal point As Point3d, ByVal firstDerivative As Vector3d)
        Dim blockAngle As Double = 0.0
        Dim radAngle As Double = Math.Atan2(firstDerivative.Y, firstDerivative.X)
        Dim direction As String = GetDirectionToMoveAlongSelectedObject()
        Dim eachBlockID As ObjectId = New ObjectId
        radAngle = radAngle * -1
        If AngleOrientation.ToLower = "relative" Then
            blockAngle = GetNormalAngle(DownstreamOffset, radAngle)
        Else
            blockAngle = Angle * (Math.PI / 180)
        End If
        ' Reverse travel adds a half turn to every orientation, fixed angles included.
        If _direction = "-" Then
            blockAngle = blockAngle + Math.PI
        End If

        eachBlockID = DownstreamBlock.PlaceBlock(point, blockAngle)
        ' Only ids other than the default ObjectId are collected for grouping.
        If eachBlockID <> New ObjectId Then objIdCollection.Add(eachBlockID)
    End Sub
    ''' <summary>
    ''' Same steps as the downstream version, with "perpendicular" as an extra option that applies a
    ''' further quarter turn.
    ''' </summary>
    Private Sub DrawCenterBlock(ByVal point As Point3d, ByVal firstDerivative As Vector3d)
        ' Returning here lets callers pass center positions when no center block is set, which
        ' Increment and Once rely on.
        If CenterBlock Is Nothing Then Return
        Dim blockAngle As Double = 0.0
        Dim radAngle As Double = Math.Atan2(firstDerivative.Y, firstDerivative.X)
        Dim eachBlockID As ObjectId = New ObjectId
        radAngle = radAngle * -1
        If AngleOrientation.ToLower = "relative" Then
            blockAngle = GetNormalAngle(CenterOffset, radAngle)
        ElseIf AngleOrientation.ToLower = "perpendicular" Then
            ' Perpendicular starts from the relative normal angle and then subtracts π/2.
            blockAngle = GetNormalAngle(CenterOffset, radAngle)
            blockAngle = MakePerpendicular(CenterOffset, blockAngle)
        Else
            blockAngle = Angle * (Math.PI / 180)
        End If
        If _direction = "-" Then
            blockAngle = blockAngle + Math.PI
        End If

        eachBlockID = CenterBlock.PlaceBlock(point, blockAngle)
        If eachBlockID <> New ObjectId Then objIdCollection.Add(eachBlockID)
    End Sub
    ''' <summary>
    ''' Same rotation rules as the downstream block, using the sign of UpstreamOffset. Only
    ''' "relative" and the fixed Angle are supported.
    ''' </summary>
    Private Sub DrawUpstreamBlock(ByVal point As Point3d, ByVal firstDerivative As Vector3d)
        Dim blockAngle As Double = 0.0
        Dim eachBlockID As ObjectId = New ObjectId
        Dim radAngle As Double = Math.Atan2(firstDerivative.Y, firstDerivative.X)
        radAngle = radAngle * -1
        If AngleOrientation.ToLower = "relative" Then
            blockAngle = GetNormalAngle(UpstreamOffset, radAngle)
        Else
            blockAngle = Angle * (Math.PI / 180)
        End If
        If _direction = "-" Then
            blockAngle = blockAngle + Math.PI
        End If
        eachBlockID = UpStreamBlock.PlaceBlock(point, blockAngle)
        If eachBlockID <> New ObjectId Then objIdCollection.Add(eachBlockID)
    End Sub
    ''' <summary>
    ''' Classifies one role's distance against its trimmed range and the selected-curve bounds, and
    ''' returns both decisions by reference. Forward example with actual start 5, actual end 50,
    ''' selected start 0 and selected end 60: a distance of 3 is skipped and continues, 20 is
    ''' placed, 55 is skipped and exits, 70 exits, and -2 is skipped and continues.
    ''' </summary>
    Private Sub PlaceBlockRules(ByVal blockDistance As Double, ByVal blockCurve As Curve, ByVal startPoint As Point3d, _
                         ByVal actualStartPoint As Point3d, ByVal curveEndPoint As Point3d, ByVal actualEndPoint As Point3d, _
                         ByRef placeBlock As Boolean, ByRef exitLoop As Boolean)

        ' Every distance is rounded to 4 decimals, so a block that lands on an end within floating
        ' error still counts as on it. For example, 50.00004 becomes 50.0 and is drawn.
        blockDistance = Math.Round(blockDistance, 4, MidpointRounding.AwayFromZero)
        Dim actualBlockStartPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(actualStartPoint), 4, MidpointRounding.AwayFromZero)
        Dim actualBlockEndPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(actualEndPoint), 4, MidpointRounding.AwayFromZero)
        Dim blockStartPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(startPoint), 4, MidpointRounding.AwayFromZero)
        Dim blockEndPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(curveEndPoint), 4, MidpointRounding.AwayFromZero)


        ' Reverse mirrors the tests, with distances falling from the actual start toward the
        ' actual end. Above the actual start, up to the end-point bound, is skipped and continues.
        ' Below the actual end, down to the start-point bound, exits. The inclusive trimmed range
        ' places the block.
        If _direction = "-" Then
            If blockDistance > actualBlockStartPointDistance And blockDistance <= blockEndPointDistance Then
                placeBlock = False
                exitLoop = False
            ElseIf blockDistance < actualBlockEndPointDistance And blockDistance >= blockStartPointDistance Then
                placeBlock = False
                exitLoop = True
            ElseIf blockDistance <= actualBlockStartPointDistance And blockDistance >= actualBlockEndPointDistance Then
                placeBlock = True
                exitLoop = False
            ElseIf blockDistance > blockEndPointDistance Then
                placeBlock = False
                exitLoop = False
            Else
                placeBlock = False
                exitLoop = True
            End If

        Else
            If blockDistance < actualBlockStartPointDistance And blockDistance >= blockStartPointDistance Then
                placeBlock = False
                exitLoop = False
            ElseIf blockDistance > actualBlockEndPointDistance And blockDistance <= blockEndPointDistance Then
                placeBlock = False
                exitLoop = True
            ElseIf blockDistance >= actualBlockStartPointDistance And blockDistance <= actualBlockEndPointDistance Then
                placeBlock = True
                exitLoop = False
            ElseIf blockDistance < blockStartPointDistance Then
                placeBlock = False
                exitLoop = False
            Else
                placeBlock = False
                exitLoop = True
            End If
        End If
    End Sub
    Private Sub PlaceBlockRules2(ByVal blockDistance As Double, ByVal blockCurve As Curve, ByVal startPoint As Point3d, _
                         ByVal actualStartPoint As Point3d, ByVal curveEndPoint As Point3d, ByVal actualEndPoint As Point3d, _
                         ByRef placeBlock As Boolean, ByRef exitLoop As Boolean)
        blockDistance = Math.Round(blockDistance, 4, MidpointRounding.AwayFromZero)
        Dim actualPointStartPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(actualStartPoint), 4, MidpointRounding.AwayFromZero)
        Dim actualPointEndPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(actualEndPoint), 4, MidpointRounding.AwayFromZero)
        Dim blockStartPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(startPoint), 4, MidpointRounding.AwayFromZero)
        Dim blockEndPointDistance As Double = Math.Round(blockCurve.GetDistAtPoint(curveEndPoint), 4, MidpointRounding.AwayFromZero)

        If _direction = "-" Then
            If blockDistance >= blockCurve.GetDistAtPoint(actualStartPoint) And blockDistance <= blockCurve.GetDistAtPoint(curveEndPoint) Then
                placeBlock = True
                exitLoop = False
            ElseIf blockDistance <= blockCurve.GetDistAtPoint(actualEndPoint) And blockDistance >= blockCurve.GetDistAtPoint(startPoint) Then
                placeBlock = True
                exitLoop = True
            ElseIf blockDistance < blockCurve.GetDistAtPoint(actualStartPoint) And blockDistance > blockCurve.GetDistAtPoint(actualEndPoint) Then
                placeBlock = True
                exitLoop = False
            ElseIf blockDistance > blockCurve.GetDistAtPoint(curveEndPoint) Then
                placeBlock = False
                exitLoop = False
            Else
                placeBlock = False
                exitLoop = True
            End If
        Else
            If blockDistance <= blockCurve.GetDistAtPoint(actualStartPoint) And blockDistance >= blockCurve.GetDistAtPoint(startPoint) Then
                placeBlock = True
                exitLoop = False
            ElseIf blockDistance >= blockCurve.GetDistAtPoint(actualEndPoint) And blockDistance <= blockCurve.GetDistAtPoint(curveEndPoint) Then
                placeBlock = True
                exitLoop = True
            ElseIf blockDistance > blockCurve.GetDistAtPoint(actualStartPoint) And blockDistance < blockCurve.GetDistAtPoint(actualEndPoint) Then
                placeBlock = True
                exitLoop = False
            ElseIf blockDistance < blockCurve.GetDistAtPoint(startPoint) Then
                placeBlock = False
                exitLoop = False
            Else
                placeBlock = False
                exitLoop = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finds an unused group name in the drawing's group dictionary, creates a selectable group
    ''' under it and adds every collected block id. The document is locked for the whole edit.
    ''' </summary>
    Private Sub Group()
        'Get the current document and database, and start a transaction
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim ed As Editor = acDoc.Editor
        ' Names tried are UnnamedBlockGroup, then UnnamedBlockGroup1 through UnnamedBlockGroup99.
        ' When the 99 name is taken too, the counter reaches 100 and the search stops without
        ' checking that last name.
        Dim groupName As String = "UnnamedBlockGroup"

        ' The document lock covers both the name search and the group creation.
        Using acLckDoc As DocumentLock = acDoc.LockDocument()
            ' Committed only when a name was found. Otherwise the transaction is disposed
            ' uncommitted and no group is created.
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                Dim groupDict As DBDictionary = acTrans.GetObject(acCurDb.GroupDictionaryId, _
                                                    OpenMode.ForRead)
                Dim groupNumber As Integer = 0
                Dim suitableName As Boolean = False
                ' Exits through Exit Do on success or on the 100 limit. The Until test only
                ' matters after the Catch.
                Do
                    Try
                        ' Check the group name
                        If groupDict.Contains(groupName) = True Then
                            ed.WriteMessage("Group name already exists, trying different name..." & vbCrLf)
                            groupNumber = groupNumber + 1
                            groupName = "UnnamedBlockGroup" & groupNumber
                            suitableName = False
                        Else
                            ed.WriteMessage("Found valid group name. Name: " & groupName & vbCrLf)
                            suitableName = True
                            Exit Do
                        End If

                        ' Give up after 100 tries
                        If groupNumber >= 100 Then
                            ' No group is created. The placed blocks remain in the drawing
                            ' ungrouped.
                            ed.WriteMessage("Could not find a suitable group name, you will have to manually create the group." & vbCrLf)
                            suitableName = False
                            Exit Do
                        End If

                    Catch ex As Exception
                        ' A failed check does not advance the counter, so the same name is checked
                        ' again.
                        ed.WriteMessage("Invalid group name, trying different name..." & vbCrLf)
                        suitableName = False
                    End Try
                Loop Until suitableName = True

                ' Found a suitable name, now create the group
                If suitableName Then

                    ' Create a new group
                    Dim acGroup As Autodesk.AutoCAD.DatabaseServices.Group = New Autodesk.AutoCAD.DatabaseServices.Group("Block group with no name.", True)

                    ' Add the new group to the dictionary
                    groupDict.UpgradeOpen()
                    ' The dictionary is upgraded to write first. The group is then registered with
                    ' the transaction so it is saved on commit.
                    groupDict.SetAt(groupName, acGroup)
                    acTrans.AddNewlyCreatedDBObject(acGroup, True)

                    ' Open the Block table for read
                    Dim blkTbl As BlockTable = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                    ' Open the Block table record Model space for read
                    Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)


                    'Add the ObjectIdCollection to the Group
                    acGroup.InsertAt(0, objIdCollection)

                    'Commit the Transaction
                    acTrans.Commit()
                End If
            End Using
        End Using
    End Sub
End Class
