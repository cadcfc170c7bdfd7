' Works out the right-hand key points of a bridge deck cross section, joins them with left-side
' points into top and bottom slab outlines, looks up barrier, railing, median, separator and
' sidewalk definitions by label, and attaches to or starts MicroStation. Every point is measured
' from midBreakPt at the origin: X grows to the right and elevation changes by run times slope.
' The results go into the shared midBreakPt, midLowerBreakPt, leftElements and rightElements
' fields. The slab line builders only read those fields, so the key points must be calculated
' before the lines are built. The lookup functions read the deck standards in meSettings, and
' CalcRightDeckKeyPoints uses them to size barriers, railings and sidewalks.
Imports MicroStationDGN
Partial Friend Class MicroStationElements

#Region "Find Objects in Settings"

    ''' <summary>
    ''' Fills rightElements with the gutter, break, coping, barrier, railing and sidewalk points for
    ''' the right side. Returns True when every point is set. Returns False after showing a message
    ''' box when a named barrier is not in the settings or any exception occurs.
    ''' </summary>
    Private Function CalcRightDeckKeyPoints() As Boolean
        Try

            'the middle break point is the same for both sides
            midBreakPt.X = 0.0#
            midBreakPt.Y = 0.0#
            midBreakPt.Z = 0.0#
            midLowerBreakPt = midBreakPt
            ' The lower middle point sits one slab thickness below the crown. For example, a
            ' thickness of 0.75 gives Y = -0.75.
            midLowerBreakPt.Y = midBreakPt.Y - meData.Slab.SlabThickness

            ' With a uniform slope, both sides share one deck slope. Otherwise the right slab's
            ' own slope is used.
            If meData.Slab.UniformSlope Then
                'use the uniform slope for the right side if universal slope desired
                rightElements.deckSlope = meData.Slab.UniformDeckSlope
            Else
                rightElements.deckSlope = meData.Slab.RightSlab.Slope
            End If
            rightElements.sidewalkSlope = meData.Slab.RightSlab.SidewalkSlope

            ' deckLength is the horizontal run from the centerline to the gutter, and it is taken
            ' from the Gutter setting.
            rightElements.deckLength = meData.Slab.RightSlab.Gutter

            ' When coping is zero, copingLength is not assigned and keeps whatever value the field
            ' already held.
            If Not meData.Slab.RightSlab.Coping = 0.0# Then
                rightElements.copingLength = meData.Slab.RightSlab.Coping
            End If
            'find the elements that are on this side of the slab
            Dim oBarrier As Barrier = Nothing
            ' The four branches choose by whether coping is zero and whether a barrier is named.
            ' Each branch starts by setting the gutter point at deckLength along the deck slope.
            If meData.Slab.RightSlab.Coping = 0.0# And meData.Slab.RightSlab.Barrier.ToLower = "none" Then
                'just slab, no coping no barrier for right side

                rightElements.GutterPt.X = midBreakPt.X + rightElements.deckLength
                ' Worked example: deckLength 12 with slope -0.02 puts GutterPt at (12, -0.24).
                rightElements.GutterPt.Y = midBreakPt.Y + rightElements.deckLength * rightElements.deckSlope

                ' With no barrier and no coping, the break and coping points coincide with the
                ' gutter, so the slab ends at the gutter.
                rightElements.UpperBreakPt.X = rightElements.GutterPt.X
                rightElements.UpperBreakPt.Y = rightElements.GutterPt.Y
                rightElements.LowerBreakPt.X = rightElements.UpperBreakPt.X
                rightElements.LowerBreakPt.Y = rightElements.UpperBreakPt.Y - meData.Slab.SlabThickness

                rightElements.UpperCopingPt.X = rightElements.UpperBreakPt.X
                rightElements.UpperCopingPt.Y = rightElements.UpperBreakPt.Y

            ElseIf meData.Slab.RightSlab.Coping = 0.0# And meData.Slab.RightSlab.Barrier <> "" Then
                'If coping = 0 then find the traffic barrier dimensions on the right side of the slab
                'find the traffic barrier on the right side
                rightElements.GutterPt.X = midBreakPt.X + rightElements.deckLength
                rightElements.GutterPt.Y = midBreakPt.Y + rightElements.deckLength * rightElements.deckSlope

                ' findTrafficBarrier returns Nothing when no label matches, which leads to the
                ' error message below.
                oBarrier = findTrafficBarrier(meData.Slab.RightSlab.Barrier)

                If Not oBarrier Is Nothing Then

                    rightElements.barrier = oBarrier
                    'take care of the upper break point
                    rightElements.UpperBreakPt.X = rightElements.GutterPt.X + oBarrier.Width
                    ' The break point lies one barrier width beyond the gutter on the same deck
                    ' slope. For example, width 1.5 from (12, -0.24) at -0.02 gives (13.5, -0.27).
                    rightElements.UpperBreakPt.Y = rightElements.GutterPt.Y + oBarrier.Width * rightElements.deckSlope
                    rightElements.LowerBreakPt.X = rightElements.UpperBreakPt.X
                    rightElements.LowerBreakPt.Y = rightElements.UpperBreakPt.Y - meData.Slab.SlabThickness

                    'have the barrier gutter offset
                    rightElements.GutterOffsetPt.X = rightElements.GutterPt.X + rightElements.barrier.GutterOffset
                    ' The gutter offset point sits on the deck slope GutterOffset past the gutter.
                    rightElements.GutterOffsetPt.Y = rightElements.GutterPt.Y + rightElements.barrier.GutterOffset * rightElements.deckSlope

                    'get the traffic barrier height
                    rightElements.BackHeightBarrierPt.X = rightElements.UpperBreakPt.X
                    ' The back height is measured up from the gutter elevation, not from the break
                    ' point elevation.
                    rightElements.BackHeightBarrierPt.Y = rightElements.GutterPt.Y + rightElements.barrier.BackHeight

                    ' The coping point extends past the break point by the barrier's CopingOffset,
                    ' still on the deck slope.
                    rightElements.UpperCopingPt.X = rightElements.UpperBreakPt.X + oBarrier.CopingOffset
                    rightElements.UpperCopingPt.Y = rightElements.UpperBreakPt.Y + oBarrier.CopingOffset * rightElements.deckSlope

                Else
                    MsgBox("Error: Right Barrier information can not be found for barrier type: " & meData.Slab.RightSlab.Barrier & vbLf & _
                          "Execution Halted" & vbLf & _
                          "This is usually caused by the SuperSectionData.xml file being modified", MsgBoxStyle.Exclamation)
                    ' The points assigned before this return stay in rightElements.
                    Return False
                End If

            ElseIf Not meData.Slab.RightSlab.Coping = 0.0# And meData.Slab.RightSlab.Barrier.ToLower = "none" Then

                rightElements.GutterPt.X = midBreakPt.X + rightElements.deckLength
                rightElements.GutterPt.Y = midBreakPt.Y + rightElements.deckLength * rightElements.deckSlope


                rightElements.UpperBreakPt.X = rightElements.GutterPt.X
                rightElements.UpperBreakPt.Y = rightElements.GutterPt.Y
                rightElements.LowerBreakPt.X = rightElements.UpperBreakPt.X
                rightElements.LowerBreakPt.Y = rightElements.UpperBreakPt.Y - meData.Slab.SlabThickness

                'Upper Coping point is the summation of the slab middle break point, the coping length, and the height or fall of the concrete
                ' in between the gutter and the upper break point
                'the upper break point is the same as the gutter point
                rightElements.UpperCopingPt.X = midBreakPt.X + rightElements.copingLength
                ' The coping point sits copingLength from the centerline. Its elevation climbs
                ' from the break point along the sidewalk slope over the run beyond the gutter.
                ' For example, copingLength 14, deckLength 12, sidewalk slope 0.02 and break Y
                ' -0.24 give (14, -0.20).
                rightElements.UpperCopingPt.Y = rightElements.UpperBreakPt.Y + (rightElements.copingLength - rightElements.deckLength) * meData.Slab.RightSlab.SidewalkSlope

            ElseIf Not meData.Slab.RightSlab.Coping = 0.0# And Not meData.Slab.RightSlab.Barrier.ToLower = "none" Then
                'Coping is not 0 and there is a barrier so the gutter occurs before the coping
                rightElements.GutterPt.X = midBreakPt.X + rightElements.deckLength
                rightElements.GutterPt.Y = midBreakPt.Y + rightElements.deckLength * rightElements.deckSlope

                oBarrier = findTrafficBarrier(meData.Slab.RightSlab.Barrier)

                If Not oBarrier Is Nothing Then

                    rightElements.barrier = oBarrier
                    'take care of the upper break point
                    rightElements.UpperBreakPt.X = rightElements.GutterPt.X + oBarrier.Width
                    rightElements.UpperBreakPt.Y = rightElements.GutterPt.Y + oBarrier.Width * rightElements.deckSlope
                    rightElements.LowerBreakPt.X = rightElements.UpperBreakPt.X
                    rightElements.LowerBreakPt.Y = rightElements.UpperBreakPt.Y - meData.Slab.SlabThickness

                    'have the barrier gutter offset
                    rightElements.GutterOffsetPt.X = rightElements.GutterPt.X + rightElements.barrier.GutterOffset
                    rightElements.GutterOffsetPt.Y = rightElements.GutterPt.Y + rightElements.barrier.GutterOffset * rightElements.deckSlope

                    'get the traffic barrier height
                    rightElements.BackHeightBarrierPt.X = rightElements.UpperBreakPt.X
                    rightElements.BackHeightBarrierPt.Y = rightElements.GutterPt.Y + rightElements.barrier.BackHeight

                    ' Multiplying by slopeSign turns the subtraction below into an addition, so a
                    ' positive sidewalk slope raises the coping point.
                    Const slopeSign As Double = -1.0#
                    'the upper coping pt elevation has to consider the delta elevation AND 
                    'whether or not the sidewalk slope is with or against the down slope of the slab
                    'if the sidewalk slope is the same as the slab slope which is perpendicular to the centerline
                    rightElements.UpperCopingPt.X = midBreakPt.X + rightElements.copingLength
                    ' Worked example: coping X 16, break point (13.5, -0.27) and sidewalk slope
                    ' 0.02 give Y = -0.27 + 2.5 * 0.02 = -0.22. If copingLength is less than the
                    ' break X, the run is negative and the sign flips.
                    rightElements.UpperCopingPt.Y = rightElements.UpperBreakPt.Y - (rightElements.UpperCopingPt.X - rightElements.UpperBreakPt.X) * meData.Slab.RightSlab.SidewalkSlope * slopeSign


                Else
                    MsgBox("Error: Right Barrier information can not be found for barrier type: " & meData.Slab.RightSlab.Barrier & vbLf & _
                          "Execution Halted" & vbLf & _
                          "This is usually caused by the SuperSectionData.xml file being modified", MsgBoxStyle.Exclamation)
                    Return False
                End If

            End If

            'determine the side walks and pedestrian railings
            Dim oSideWalk As SideWalk = Nothing
            Dim oPedBike As Barrier = Nothing
            ' The test matches any label containing "none", not only an exact match. When a raised
            ' sidewalk is present, the coping elevation is first recomputed from the break point
            ' along the deck slope, which replaces the value set by the branches above.
            If meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") Then
                'if there is no raised sidewalk then see what's the pedbike railing

                If Not meData.Slab.RightSlab.PedBikeRailing.ToLower = "none" Then
                    ' The railing is looked up only when its label is not exactly "none". A label
                    ' with no match leaves the railing points unset.
                    oPedBike = findPedBikeRailing(meData.Slab.RightSlab.PedBikeRailing)

                    If Not oPedBike Is Nothing Then
                        rightElements.pedBikeBarrier = oPedBike
                        ' The railing base sits inward from the coping by its width plus coping
                        ' offset, falling along the sidewalk slope. For example, coping (16,
                        ' -0.22), width 1, offset 0.25 and slope 0.02 give (14.75, -0.245).
                        rightElements.PedBikeBarrierPt.X = rightElements.UpperCopingPt.X - rightElements.pedBikeBarrier.Width - rightElements.pedBikeBarrier.CopingOffset
                        rightElements.PedBikeBarrierPt.Y = rightElements.UpperCopingPt.Y - (rightElements.pedBikeBarrier.Width + rightElements.pedBikeBarrier.CopingOffset) * rightElements.sidewalkSlope

                        rightElements.RailGutterOffsetPt.X = rightElements.PedBikeBarrierPt.X + rightElements.pedBikeBarrier.GutterOffset
                        rightElements.RailGutterOffsetPt.Y = rightElements.PedBikeBarrierPt.Y + rightElements.pedBikeBarrier.GutterOffset * rightElements.sidewalkSlope

                        ' The back height point is at the outer face of the railing, BackHeight
                        ' above the railing base. The back bottom point lies below it on the
                        ' sidewalk slope.
                        rightElements.RailBackHeightPt.X = rightElements.PedBikeBarrierPt.X + rightElements.pedBikeBarrier.Width
                        rightElements.RailBackHeightPt.Y = rightElements.PedBikeBarrierPt.Y + rightElements.pedBikeBarrier.BackHeight
                        rightElements.RailBackBottomPt.X = rightElements.RailBackHeightPt.X
                        rightElements.RailBackBottomPt.Y = rightElements.PedBikeBarrierPt.Y + rightElements.pedBikeBarrier.Width * rightElements.sidewalkSlope
                    End If
                End If

            Else
                'if there is a raised sidewalk then determine it's coping point and the pedbike barriers that are attached to it
                'the coping Y point is the Upper Break Y point plus the absolute difference between the break and coping X points
                ' and the deck slope.
                rightElements.UpperCopingPt.Y = rightElements.UpperBreakPt.Y + Math.Abs(rightElements.UpperBreakPt.X - rightElements.UpperCopingPt.X) * rightElements.deckSlope
                ' oSideWalk is Nothing when the label is not in the SideWalks settings.
                oSideWalk = findSideWalk(meData.Slab.RightSlab.RaisedSidewalk)

                ' The buildup cases compare RightSlab.Slope itself, even when a uniform deck slope
                ' is in use.
                If meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("buildup") Then
                    ' Downslope case: the sidewalk gutter and back points both sit at the deck
                    ' break point. The coping elevation rises from there along the sidewalk slope
                    ' over the absolute run.
                    If meData.Slab.RightSlab.Slope <= 0.0# And Not meData.Slab.RightSlab.Slope = meData.Slab.RightSlab.SidewalkSlope Then
                        'since the deck slope is always perpendicular the the X axis
                        'we need to do a simple linear interpolation for the lower deck point
                        ' using the absolute difference between the break point and the coping point with the slope to determine the rise over run
                        'And adding it to the upper break point to get the coping point
                        'store the points in the general side walk gutter and coping points
                        rightElements.sideWalkGutterPt = rightElements.UpperBreakPt
                        rightElements.sideWalkBackPt = rightElements.sideWalkGutterPt
                        rightElements.sideWalkCopingPt.X = rightElements.UpperCopingPt.X
                        ' Worked example: break point (13.5, -0.27), coping X 16 and sidewalk
                        ' slope 0.02 give a sidewalk coping Y of -0.27 + 2.5 * 0.02 = -0.22.
                        rightElements.sideWalkCopingPt.Y = rightElements.UpperBreakPt.Y + Math.Abs(rightElements.UpperBreakPt.X - rightElements.UpperCopingPt.X) * rightElements.sidewalkSlope
                    ElseIf meData.Slab.RightSlab.Slope > 0.0# And Not meData.Slab.RightSlab.Slope = meData.Slab.RightSlab.SidewalkSlope Then
                        'for slab upslopes the high part of the raised sidewalk is the
                        'coping point
                        rightElements.sideWalkCopingPt = rightElements.UpperCopingPt
                        rightElements.sideWalkGutterPt = rightElements.UpperBreakPt
                        rightElements.sideWalkBackPt.X = rightElements.sideWalkGutterPt.X
                        rightElements.sideWalkBackPt.Y = rightElements.sideWalkCopingPt.Y - Math.Abs(rightElements.UpperCopingPt.X - rightElements.sideWalkBackPt.X) * rightElements.sidewalkSlope
                    Else
                        'no buildup raised sidewalk side
                        'the sidewalk is the slope of the slab, do simple calculations to find the coping point
                        rightElements.sideWalkGutterPt = rightElements.UpperBreakPt
                        rightElements.sideWalkBackPt = rightElements.sideWalkGutterPt
                        rightElements.sideWalkCopingPt = rightElements.UpperCopingPt
                    End If
                Else
                    ' The curb-type sidewalk steps up from the break point: the back point is
                    ' Width across and Height up. For example, width 0.5 and height 0.67 from
                    ' (13.5, -0.27) give (14.0, 0.40).
                    rightElements.sideWalkGutterPt = rightElements.UpperBreakPt
                    rightElements.sideWalkBackPt.X = rightElements.sideWalkGutterPt.X + oSideWalk.Width
                    rightElements.sideWalkBackPt.Y = rightElements.sideWalkGutterPt.Y + oSideWalk.Height

                    'the side walk coping point is perpendicular to the slab deck coping point and the side walk back point
                    rightElements.sideWalkCopingPt.X = rightElements.UpperCopingPt.X
                    ' The sidewalk coping elevation runs from the back point along the sidewalk
                    ' slope, using the absolute horizontal distance.
                    rightElements.sideWalkCopingPt.Y = rightElements.sideWalkBackPt.Y + Math.Abs(rightElements.UpperCopingPt.X - rightElements.sideWalkBackPt.X) * rightElements.sidewalkSlope
                    'check to see if the sidewalk actually intersects the deck
                    If rightElements.UpperCopingPt.Y > rightElements.sideWalkCopingPt.Y Then
                        MsgBox("Right sidewalk cannot be constructed correctly due to slope of sidewalk intersecting deck: See drawing for reference", MsgBoxStyle.Exclamation)
                    End If
                End If

                'get the pedbike railing against the railing
                If Not oSideWalk Is Nothing Then
                    If Not meData.Slab.RightSlab.PedBikeRailing.ToLower = "none" Then
                        oPedBike = findPedBikeRailing(meData.Slab.RightSlab.PedBikeRailing)

                        If Not oPedBike Is Nothing Then
                            rightElements.pedBikeBarrier = oPedBike
                            rightElements.PedBikeBarrierPt.X = rightElements.UpperCopingPt.X - rightElements.pedBikeBarrier.Width - rightElements.pedBikeBarrier.CopingOffset
                            ' Unlike the no-sidewalk case, the railing base elevation is taken
                            ' from the sidewalk coping point. The X position is still taken from
                            ' the deck coping.
                            rightElements.PedBikeBarrierPt.Y = rightElements.sideWalkCopingPt.Y - (rightElements.pedBikeBarrier.Width + rightElements.pedBikeBarrier.CopingOffset) * rightElements.sidewalkSlope

                            rightElements.RailGutterOffsetPt.X = rightElements.PedBikeBarrierPt.X + rightElements.pedBikeBarrier.GutterOffset
                            rightElements.RailGutterOffsetPt.Y = rightElements.PedBikeBarrierPt.Y + rightElements.pedBikeBarrier.GutterOffset * rightElements.sidewalkSlope

                            rightElements.RailBackHeightPt.X = rightElements.PedBikeBarrierPt.X + rightElements.pedBikeBarrier.Width
                            rightElements.RailBackHeightPt.Y = rightElements.PedBikeBarrierPt.Y + rightElements.pedBikeBarrier.BackHeight
                            rightElements.RailBackBottomPt.X = rightElements.RailBackHeightPt.X
                            rightElements.RailBackBottomPt.Y = rightElements.PedBikeBarrierPt.Y + rightElements.pedBikeBarrier.Width * rightElements.sidewalkSlope

                        End If
                    End If
                    rightElements.sidewalkEl = oSideWalk
                End If
            End If

            ' The lower coping point is computed after every branch, so it reflects any recomputed
            ' coping elevation. It lies one slab thickness straight below the upper coping point.
            rightElements.LowerCopingPt.X = rightElements.UpperCopingPt.X
            rightElements.LowerCopingPt.Y = rightElements.UpperCopingPt.Y - meData.Slab.SlabThickness
            Return True

        Catch ex As Exception

            ' Any exception in the calculation is reported here, and False tells the caller to
            ' stop.
            MsgBox("Error in MicroStationElements.CalcRightDeckKeyPoints routine" & vbLf & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills lines(0) through lines(3) with the slab underside, running from the left lower coping
    ''' through the left break, the lower middle point and the right break to the right lower
    ''' coping. The array must already have at least four slots.
    ''' </summary>
    Private Sub CreateBottombottomSlabLines(ByRef lines() As cLine)
        Dim i As Integer = 0
        lines(i) = New cLine
        lines(i).X = leftElements.LowerCopingPt.X
        lines(i).Y = leftElements.LowerCopingPt.Y
        lines(i).X2 = leftElements.LowerBreakPt.X
        lines(i).Y2 = leftElements.LowerBreakPt.Y

        i += 1
        lines(i) = New cLine
        ' Each segment starts where the previous one ended, so the four segments form one unbroken
        ' outline.
        lines(i).X = lines(i - 1).X2
        lines(i).Y = lines(i - 1).Y2
        lines(i).X2 = midLowerBreakPt.X
        lines(i).Y2 = midLowerBreakPt.Y


        i += 1
        lines(i) = New cLine
        lines(i).X = lines(i - 1).X2
        lines(i).Y = lines(i - 1).Y2
        lines(i).X2 = rightElements.LowerBreakPt.X
        lines(i).Y2 = rightElements.LowerBreakPt.Y


        i += 1
        lines(i) = New cLine
        lines(i).X = lines(i - 1).X2
        lines(i).Y = lines(i - 1).Y2
        lines(i).X2 = rightElements.LowerCopingPt.X
        lines(i).Y2 = rightElements.LowerCopingPt.Y

    End Sub
    ''' <summary>
    ''' Builds the slab top the same way, from the left upper coping through the left break, the
    ''' crown and the right break to the right upper coping. It reads points that the key point
    ''' calculations must already have set.
    ''' </summary>
    Private Sub CreateTopSlabLines(ByRef lines() As cLine)
        Dim i As Integer = 0
        lines(i) = New cLine
        lines(i).X = leftElements.UpperCopingPt.X
        lines(i).Y = leftElements.UpperCopingPt.Y
        lines(i).X2 = leftElements.UpperBreakPt.X
        lines(i).Y2 = leftElements.UpperBreakPt.Y

        i += 1
        lines(i) = New cLine
        lines(i).X = lines(i - 1).X2
        lines(i).Y = lines(i - 1).Y2
        lines(i).X2 = midBreakPt.X
        lines(i).Y2 = midBreakPt.Y

        i += 1
        lines(i) = New cLine
        lines(i).X = lines(i - 1).X2
        lines(i).Y = lines(i - 1).Y2
        lines(i).X2 = rightElements.UpperBreakPt.X
        lines(i).Y2 = rightElements.UpperBreakPt.Y

        i += 1
        lines(i) = New cLine
        lines(i).X = lines(i - 1).X2
        lines(i).Y = lines(i - 1).Y2
        lines(i).X2 = rightElements.UpperCopingPt.X
        lines(i).Y2 = rightElements.UpperCopingPt.Y


    End Sub
    ''' <summary>
    ''' A "none" label returns a new Barrier with zero width, height, coping offset and minimum deck
    ''' thickness, so callers can use it without a null check. Any other label is matched without
    ''' regard to case against TrafficBarriers, and the first match is returned. No match, or an
    ''' exception such as a Nothing label, gives Nothing.
    ''' </summary>
    Friend Function findTrafficBarrier(ByVal strName As String) As Barrier
        Dim trafficBarrier As New Barrier
        Try
            If strName.ToLower = "none" Then
                trafficBarrier.CopingOffset = 0.0#
                trafficBarrier.MinDeckThickness = 0.0#
                trafficBarrier.Width = 0.0#
                trafficBarrier.BackHeight = 0.0#
                Return trafficBarrier
            End If

            ' The loop reuses trafficBarrier as its control variable, which replaces the zeroed
            ' instance made above.
            For Each trafficBarrier In meSettings.SuperSectionSettingsDeckStandardsField.TrafficBarriers
                If trafficBarrier.Label.ToLower = strName.ToLower Then
                    Return trafficBarrier
                End If
            Next

            Return Nothing
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.findTrafficBarrier routine" & vbLf & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works like findTrafficBarrier over PedBikeRailings, but the "none" result zeroes only coping
    ''' offset, width and back height.
    ''' </summary>
    Private Function findPedBikeRailing(ByVal strName As String) As Barrier
        Dim pedBike As New Barrier
        Try
            If strName.ToLower = "none" Then
                pedBike.CopingOffset = 0.0#
                pedBike.Width = 0.0#
                pedBike.BackHeight = 0.0#
                Return pedBike
            End If

            For Each pedBike In meSettings.SuperSectionSettingsDeckStandardsField.PedBikeRailings
                If pedBike.Label.ToLower = strName.ToLower Then
                    Return pedBike
                End If
            Next

            Return Nothing
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.findPedBikeRailing routine" & vbLf & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Searches MedianBarriers by label without regard to case. For "none", it returns a Barrier
    ''' with only its width set to zero.
    ''' </summary>
    Private Function findMedianBarrier(ByVal strName As String) As Barrier
        Dim median As New Barrier
        Try
            If strName.ToLower = "none" Then
                median.Width = 0.0#
                Return median
            End If

            For Each median In meSettings.SuperSectionSettingsDeckStandardsField.MedianBarriers
                If median.Label.ToLower = strName.ToLower Then
                    Return median
                End If
            Next

            Return Nothing
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.findMedianBarrier routine" & vbLf & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Searches TrafficSeparators by label without regard to case. For "none", it returns a
    ''' separator with only its width set to zero.
    ''' </summary>
    Private Function findSeparator(ByVal strName As String) As SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator
        Dim separator As New SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator
        Try
            If strName.ToLower = "none" Then
                separator.Width = 0.0#
                Return separator
            End If

            For Each separator In meSettings.SuperSectionSettingsDeckStandardsField.TrafficSeparators
                If separator.Label.ToLower = strName.ToLower Then
                    Return separator
                End If
            Next

            Return Nothing
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.findSeparator routine" & vbLf & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Searches SideWalks by label without regard to case. For "none", it returns a sidewalk with
    ''' zero height and width, and for no match it returns Nothing.
    ''' </summary>
    Private Function findSideWalk(ByVal strName As String) As SideWalk
        Dim sideWalkItem As New SideWalk
        Try
            If strName.ToLower = "none" Then
                sideWalkItem.Height = 0.0#
                sideWalkItem.Width = 0.0#
                Return sideWalkItem
            End If

            For Each sideWalkItem In meSettings.SuperSectionSettingsDeckStandardsField.SideWalks
                If sideWalkItem.Label.ToLower = strName.ToLower Then
                    Return sideWalkItem
                End If
            Next

            Return Nothing
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.findSideWalk routine" & vbLf & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region


#Region "Create MicroStation Elements"


#Region "Subroutines to deal with Microstation DGN files"


    ''' <summary>
    ''' Gets the application of the program currently installed.
    ''' </summary>
    Friend Function GetMicroStationApplication() As Boolean

        ' Exactly one running session is attached to through COM. With none, the configured paths
        ' are checked, the seed file is copied to the design file, MicroStation is launched and
        ' then attached to. With more than one, the user is asked to close the extra sessions.
        Try
            Dim bError As Boolean = False

            Dim MSProcess() As Process
            MSProcess = Process.GetProcessesByName("ustation")
            If MSProcess.Length = 0 Then
                ' The second process name is searched only when no "ustation" process is found.
                MSProcess = Process.GetProcessesByName("powergeopak")
            End If
            Dim MicroStationLocation As IO.FileInfo = Nothing
            Dim UserConfigurationFile As IO.FileInfo = Nothing
            Dim DesignFile As IO.FileInfo = Nothing
            Dim SeedFile As IO.FileInfo = Nothing

            If MSProcess.Length = 1 Then
                ' GetObject with an empty path attaches to the running registered instance rather
                ' than starting a new one.
                oMSAppConnector = GetObject(, "MicroStationDGN.ApplicationObjectConnector")
                oMSApp = oMSAppConnector.Application
                oMSDgn = oMSApp.ActiveDesignFile
                Return True
            ElseIf MSProcess.Length = 0 Then
                Dim ErrorMsg As String = ""

                If ustation <> "" Then
                    MicroStationLocation = New IO.FileInfo(ustation)
                Else
                    ErrorMsg = "MicroStation executable (ustation.exe) filename location not specified"
                    bError = True
                End If

                If userConfig <> "" Then
                    UserConfigurationFile = New IO.FileInfo(userConfig)
                Else
                    ErrorMsg &= vbLf & "User configuration (ucf) filename not specified"
                    bError = True
                End If

                If dgn <> "" Then
                    DesignFile = New IO.FileInfo(dgn)
                Else
                    ErrorMsg &= vbLf & "MicroStation Design filename (dgn) filename not specified"
                    bError = True
                End If

                If seedDgn <> "" Then
                    SeedFile = New IO.FileInfo(seedDgn)
                Else
                    ErrorMsg &= vbLf & "MicroStation Seed file filename (dgn) filename not specified"
                    bError = True
                End If

                ' The early return only covers blank path settings. Missing files are collected
                ' below into the same message.
                If bError Then
                    'if all the files don't exist
                    MsgBox(ErrorMsg, MsgBoxStyle.Exclamation, "MicroStation startup error")
                    Return False
                End If

                If Not MicroStationLocation Is Nothing Then
                    ' ErrorMsg is still empty here, because any blank path has already returned,
                    ' so plain assignment loses nothing.
                    If Not MicroStationLocation.Exists Then ErrorMsg = "MicroStation.exe file does not exist at specified location"
                End If
                If Not UserConfigurationFile Is Nothing Then
                    If Not UserConfigurationFile.Exists Then ErrorMsg &= vbLf & "User configuration file does not exist at specified location"
                End If
                If Not SeedFile Is Nothing Then
                    If Not SeedFile.Exists Then ErrorMsg &= vbLf & "Seed File file does not exist at specified location"
                End If

                Try
                    ' The seed file overwrites any existing file at the dgn path. A missing seed
                    ' file makes the copy throw, and the failure is added to the message.
                    System.IO.File.Copy(SeedFile.FullName, dgn, True)
                Catch ex As Exception
                    ErrorMsg &= vbLf & "Destination dgn file could not be created" & vbLf & ex.Message
                End Try


                If Not ErrorMsg = "" Then
                    MsgBox(ErrorMsg, MsgBoxStyle.Exclamation, "MicroStation startup error")
                    Return False
                End If

                ' The paths are stored in My.Settings only when saveConfiguration is set.
                If saveConfiguration Then
                    My.Settings.UCFPath = UserConfigurationFile.FullName
                    My.Settings.UstationLocation = MicroStationLocation.FullName
                    My.Settings.SeedFileLocation = SeedFile.FullName
                End If


                ' The command line quotes the executable and passes the configuration folder with
                ' a trailing double backslash, because VB strings do not escape backslashes. It
                ' then adds the configuration name without its extension and the quoted design
                ' file. Replace removes every occurrence of the extension text, so "site.ucf"
                ' becomes "site".
                Dim MicroStationShell As String = """" & MicroStationLocation.FullName & """" _
                        & " -WS_USTN_USER=""" & UserConfigurationFile.DirectoryName & "\\"" -wu" _
                        & UserConfigurationFile.Name.Replace(UserConfigurationFile.Extension, "") _
                        & " """ & DesignFile.FullName & """"

                ' Shell starts the process minimized with focus and returns without waiting for it
                ' to finish loading.
                Shell(MicroStationShell, AppWinStyle.MinimizedFocus)

                ' The fixed five-second wait gives MicroStation time to register. If it is not
                ' ready by then, GetObject throws and the outer handler returns False.
                Threading.Thread.Sleep(5000)

                oMSAppConnector = GetObject(, "MicroStationDGN.ApplicationObjectConnector")
                oMSApp = oMSAppConnector.Application
                oMSDgn = oMSApp.ActiveDesignFile


            ElseIf MSProcess.Length > 1 Then
                MsgBox("More than one session of MicroStation is running, please shutdown extra sessions and press Draw button again", MsgBoxStyle.Information)
                Return False
            End If

            ' Only the newly launched path reaches this line, after it has attached to the new
            ' session.
            Return True
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.GetMicroStationApplication routine" & vbLf & ex.Message)
            Return False
        End Try
    End Function

#End Region


#End Region

End Class
