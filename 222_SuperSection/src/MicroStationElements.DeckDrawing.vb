' Draws one side of a deck cross section into the active MicroStation model, draws the slab
' bottom, and builds the beam list used alongside them. drawTopDeck traces the top surface of one
' side, starting at the shared midBreakPt and ending at the lower coping point. It picks its lines
' and cell placements according to whether a traffic barrier, a sidewalk with coping, and a
' pedestrian/bike barrier are present, and mirrors cells when drawing the left side.
' drawFlatSlabBottom joins both sides' lower points through midLowerBreakPt, so leftElements,
' rightElements and the mid points must be filled in before it runs. PopulateBeamList sizes and
' fills BeamList from the beam data, putting fascia beams at the ends and main beams between them.
Imports System.Drawing.Drawing2D
Imports System.Math
Imports MicroStationDGN
Imports System.Xml.Serialization

Partial Friend Class MicroStationElements

    ''' <summary>
    ''' Adds each segment as a separate line element to the active model. Visible outline goes on
    ''' ConcreteDeckLevel, segments drawn where a barrier or sidewalk is present go on
    ''' ConcreteDeckHiddenLevel, and barrier link lines go on TrafficBarrierConcreteLevel. LeftDeck
    ''' only affects cells: each placed cell is turned PI radians about the Y axis through its
    ''' pivot, which maps x to -x and mirrors it to face the other way.
    ''' </summary>
    Friend Function drawTopDeck(ByVal deckEl As DeckElements, ByVal LeftDeck As Boolean) As Boolean
        ' Kept in the shared vw field so the Redraw and Fit at the end act on view 1 of the active
        ' design file.
        vw = oMSApp.ActiveDesignFile.Views(1)
        Dim dgnEl As MicroStationDGN.LineElement
        Dim cellEl As MicroStationDGN.CellElement
        Dim scale As New MicroStationDGN.Point3d
        scale.X = 1
        scale.Y = 1
        scale.Z = 1


        ' This first segment is drawn for every call and starts at the shared midBreakPt, so the
        ' left and right halves meet at the same point; midBreakPt must be set before either call.
        dgnEl = oMSApp.CreateLineElement2(Nothing, midBreakPt, deckEl.GutterPt)
        dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
        oMSApp.ActiveModelReference.AddElement(dgnEl)
        If deckEl.barrier IsNot Nothing Then
            ' With no gutter offset, the whole span from gutter to upper break is hidden. With an
            ' offset, the part up to GutterOffsetPt stays visible and only the remainder is
            ' hidden.
            If deckEl.barrier.GutterOffset = 0 Then
                dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.GutterPt, deckEl.UpperBreakPt)
                dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckHiddenLevel)
                oMSApp.ActiveModelReference.AddElement(dgnEl)
            Else
                dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.GutterPt, deckEl.GutterOffsetPt)
                dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                oMSApp.ActiveModelReference.AddElement(dgnEl)

                dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.GutterOffsetPt, deckEl.UpperBreakPt)
                dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckHiddenLevel)
                oMSApp.ActiveModelReference.AddElement(dgnEl)
            End If

            Try
                ' The barrier cell is always inserted at GutterPt, whatever the offset. If
                ' creation throws, for example because the cell name is not in the attached
                ' library, the message is shown and drawing continues without the cell.
                cellEl = oMSApp.CreateCellElement3(deckEl.barrier.CellName, deckEl.GutterPt, True)
                If LeftDeck = True Then
                    ' Rotating about the insertion point leaves GutterPt fixed while flipping the
                    ' cell's X direction for the left side.
                    cellEl.Rotate(deckEl.GutterPt, 0, PI, 0)
                End If
                oMSApp.ActiveModelReference.AddElement(cellEl)
            Catch ex As Exception
                MessageBox.Show("Could not find cellname: " & deckEl.barrier.CellName)
            End Try

            ' Back-of-barrier line on the traffic barrier level, joining the barrier's back height
            ' point to the upper break point.
            dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.BackHeightBarrierPt, deckEl.UpperBreakPt)
            dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.TrafficBarrierConcreteLevel)
            oMSApp.ActiveModelReference.AddElement(dgnEl)

        Else
            dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.GutterPt, deckEl.UpperBreakPt)
            dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
            oMSApp.ActiveModelReference.AddElement(dgnEl)
        End If
        ' The sidewalk path needs both a sidewalk and a positive coping length. Otherwise the Else
        ' branch below draws any ped/bike barrier directly on the deck from UpperBreakPt. Both
        ' conditions are evaluated because And does not short-circuit.
        If deckEl.sidewalkEl IsNot Nothing And deckEl.copingLength > 0 Then
            dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.UpperBreakPt, deckEl.UpperCopingPt)
            dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckHiddenLevel)
            oMSApp.ActiveModelReference.AddElement(dgnEl)
            ' Only the cell depends on the name being non-empty; the sidewalk outline lines below
            ' are drawn either way.
            If deckEl.sidewalkEl.CellName IsNot Nothing And deckEl.sidewalkEl.CellName <> "" Then

                Try
                    cellEl = oMSApp.CreateCellElement3(deckEl.sidewalkEl.CellName, deckEl.sideWalkGutterPt, True)
                    If LeftDeck = True Then
                        cellEl.Rotate(deckEl.sideWalkGutterPt, 0, PI, 0)
                    End If
                    oMSApp.ActiveModelReference.AddElement(cellEl)
                Catch ex As Exception
                    MessageBox.Show("Could not find cellname: " & deckEl.sidewalkEl.CellName)
                End Try

            End If


            If deckEl.pedBikeBarrier IsNot Nothing Then
                ' Zero-offset ped/bike barrier: three segments from the sidewalk back to the
                ' sidewalk coping point, then a cell and a link line.
                If deckEl.pedBikeBarrier.GutterOffset = 0 Then
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.sideWalkBackPt, deckEl.PedBikeBarrierPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.PedBikeBarrierPt, deckEl.RailBackBottomPt)
                    ' With a shim, the barrier-to-rail-bottom segment is part of the visible
                    ' outline; without one, it goes on the hidden level.
                    If deckEl.pedBikeBarrier.Shim Then
                        dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    Else
                        dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckHiddenLevel)
                    End If
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailBackBottomPt, deckEl.sideWalkCopingPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)

                    Dim distPt As MicroStationDGN.Point3d
                    ' Cleared so that a failed creation below cannot reuse the barrier or sidewalk
                    ' cell placed earlier; the rotate and add steps check for Nothing.
                    cellEl = Nothing
                    ' Chooses the insertion point by comparing heights. Example: PedBikeBarrierPt
                    ' (10, 2), RailBackBottomPt.Y = 3, RailBackHeightPt.Y = 2.5. Here 2.5 < 3, so
                    ' the cell goes at (10, 3) and the link runs from (10, 3) down to (10, 2).
                    ' Otherwise the cell sits at PedBikeBarrierPt and the link joins
                    ' RailBackHeightPt to RailBackBottomPt.
                    If deckEl.RailBackHeightPt.Y < deckEl.RailBackBottomPt.Y Then
                        distPt.X = deckEl.PedBikeBarrierPt.X
                        distPt.Y = deckEl.RailBackBottomPt.Y
                        Try
                            cellEl = oMSApp.CreateCellElement3(deckEl.pedBikeBarrier.CellName, distPt, True)
                        Catch ex As Exception
                            MessageBox.Show("Could not find cellname: " & deckEl.pedBikeBarrier.CellName)
                        End Try
                        dgnEl = oMSApp.CreateLineElement2(Nothing, distPt, deckEl.PedBikeBarrierPt)
                    Else
                        Try
                            cellEl = oMSApp.CreateCellElement3(deckEl.pedBikeBarrier.CellName, deckEl.PedBikeBarrierPt, True)
                        Catch ex As Exception
                            MessageBox.Show("Could not find cellname: " & deckEl.pedBikeBarrier.CellName)
                        End Try
                        'draw traffic barrier height line from the top of the traffic barrier to the ped bike barrier link point.
                        dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailBackHeightPt, deckEl.RailBackBottomPt)
                    End If

                    ' The pivot is PedBikeBarrierPt even when the cell was inserted at distPt.
                    ' Because distPt shares its X, the mirror keeps the insertion on the same
                    ' vertical.
                    If LeftDeck = True AndAlso cellEl IsNot Nothing Then
                        cellEl.Rotate(deckEl.PedBikeBarrierPt, 0, PI, 0)
                    End If
                    If cellEl IsNot Nothing Then oMSApp.ActiveModelReference.AddElement(cellEl)

                    'create ped bike barrier traffic barrier link line. If ped bike rail top is below traffic barrier top.
                    If deckEl.RailBackHeightPt.Y < deckEl.RailBackBottomPt.Y = True Then
                        dgnEl = oMSApp.CreateLineElement2(Nothing, distPt, deckEl.PedBikeBarrierPt)
                    Else
                        dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailBackHeightPt, deckEl.RailBackBottomPt)
                    End If

                    ' The link line chosen above goes on the traffic barrier level, apart from the
                    ' deck outline.
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.TrafficBarrierConcreteLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                Else
                    ' Offset ped/bike barrier: four segments, of which only RailGutterOffsetPt to
                    ' RailBackBottomPt is hidden.
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.sideWalkBackPt, deckEl.PedBikeBarrierPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.PedBikeBarrierPt, deckEl.RailGutterOffsetPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailGutterOffsetPt, deckEl.RailBackBottomPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckHiddenLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailBackBottomPt, deckEl.sideWalkCopingPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)

                    Try
                        ' In this offset case the cell is always inserted at PedBikeBarrierPt,
                        ' with no height comparison. Any failure in creating, rotating or adding
                        ' skips the rest of the Try.
                        cellEl = oMSApp.CreateCellElement3(deckEl.pedBikeBarrier.CellName, deckEl.PedBikeBarrierPt, True)
                        If LeftDeck = True Then
                            cellEl.Rotate(deckEl.PedBikeBarrierPt, 0, PI, 0)
                        End If
                        oMSApp.ActiveModelReference.AddElement(cellEl)
                    Catch ex As Exception
                        MessageBox.Show("Could not find cellname: " & deckEl.pedBikeBarrier.CellName)
                    End Try


                    ' Link line from the rail back height to the rail back bottom, on the traffic
                    ' barrier level.
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailBackHeightPt, deckEl.RailBackBottomPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.TrafficBarrierConcreteLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                End If


            Else
                ' Sidewalk without a ped/bike barrier: a single visible line across the sidewalk
                ' back to its coping point.
                dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.sideWalkBackPt, deckEl.sideWalkCopingPt)
                dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                oMSApp.ActiveModelReference.AddElement(dgnEl)
            End If

            ' Drawn in every sidewalk case to close the sidewalk coping down to the deck's
            ' UpperCopingPt.
            dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.sideWalkCopingPt, deckEl.UpperCopingPt)
            dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
            oMSApp.ActiveModelReference.AddElement(dgnEl)
        Else


            ' Point3d is a structure, so distPt starts at all zeros; only X and Y are set below,
            ' leaving Z at 0.
            Dim distPt As MicroStationDGN.Point3d
            ' Without a sidewalk, the ped/bike barrier sits on the deck itself, so its segments
            ' start at UpperBreakPt instead of the sidewalk back point.
            If deckEl.pedBikeBarrier IsNot Nothing Then
                If deckEl.pedBikeBarrier.GutterOffset = 0 Then
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.UpperBreakPt, deckEl.PedBikeBarrierPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)

                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.PedBikeBarrierPt, deckEl.RailBackBottomPt)
                    ' As in the sidewalk case, a shim makes this segment visible; otherwise it is
                    ' hidden.
                    If deckEl.pedBikeBarrier.Shim Then
                        dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    Else
                        dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckHiddenLevel)
                    End If
                    oMSApp.ActiveModelReference.AddElement(dgnEl)

                Else
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.UpperBreakPt, deckEl.PedBikeBarrierPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.PedBikeBarrierPt, deckEl.RailGutterOffsetPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailGutterOffsetPt, deckEl.RailBackBottomPt)
                    dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckHiddenLevel)
                    oMSApp.ActiveModelReference.AddElement(dgnEl)

                End If
                ' Reset so that a failed creation leaves nothing to rotate or add, and the barrier
                ' cell placed earlier is not reused.
                cellEl = Nothing
                ' Same insertion rule as the sidewalk case. The cell goes at distPt when the rail
                ' back height lies below the rail back bottom, otherwise at PedBikeBarrierPt.
                If deckEl.RailBackHeightPt.Y < deckEl.RailBackBottomPt.Y Then
                    distPt.X = deckEl.PedBikeBarrierPt.X
                    distPt.Y = deckEl.RailBackBottomPt.Y
                    Try
                        cellEl = oMSApp.CreateCellElement3(deckEl.pedBikeBarrier.CellName, distPt, True)
                    Catch ex As Exception
                        MessageBox.Show("Could not find cellname: " & deckEl.pedBikeBarrier.CellName)
                    End Try
                    dgnEl = oMSApp.CreateLineElement2(Nothing, distPt, deckEl.PedBikeBarrierPt)
                Else

                    Try
                        cellEl = oMSApp.CreateCellElement3(deckEl.pedBikeBarrier.CellName, deckEl.PedBikeBarrierPt, True)
                    Catch ex As Exception
                        MessageBox.Show("Could not find cellname: " & deckEl.pedBikeBarrier.CellName)
                    End Try
                    'draw traffic barrier height line from the top of the traffic barrier to the ped bike barrier link point.
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailBackHeightPt, deckEl.RailBackBottomPt)
                End If

                ' Mirrors the ped/bike barrier cell for the left deck only when it was actually
                ' created.
                If LeftDeck = True AndAlso cellEl IsNot Nothing Then
                    cellEl.Rotate(deckEl.PedBikeBarrierPt, 0, PI, 0)
                End If
                If cellEl IsNot Nothing Then oMSApp.ActiveModelReference.AddElement(cellEl)
                'create ped bike barrier traffic barrier link line. If ped bike rail top is below traffic barrier top.

                If deckEl.RailBackHeightPt.Y < deckEl.RailBackBottomPt.Y = True Then
                    dgnEl = oMSApp.CreateLineElement2(Nothing, distPt, deckEl.PedBikeBarrierPt)
                Else
                    dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailBackHeightPt, deckEl.RailBackBottomPt)
                End If
                ' Link line on the traffic barrier level, as in the sidewalk path.
                dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.TrafficBarrierConcreteLevel)
                oMSApp.ActiveModelReference.AddElement(dgnEl)

                ' Closes from the rail back bottom to the coping, replacing the direct
                ' break-to-coping line of the no-barrier case.
                dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.RailBackBottomPt, deckEl.UpperCopingPt)
                dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                oMSApp.ActiveModelReference.AddElement(dgnEl)

            Else
                ' No sidewalk and no ped/bike barrier: the top surface runs straight from the
                ' upper break point to the coping.
                dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.UpperBreakPt, deckEl.UpperCopingPt)
                dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
                oMSApp.ActiveModelReference.AddElement(dgnEl)
            End If
        End If
        ' The coping face from upper to lower coping point ends every path. The view is then
        ' redrawn and fitted so all newly added elements show.
        dgnEl = oMSApp.CreateLineElement2(Nothing, deckEl.UpperCopingPt, deckEl.LowerCopingPt)
        dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
        oMSApp.ActiveModelReference.AddElement(dgnEl)
        vw.Redraw()
        vw.Fit(True)
    End Function

    Friend Function drawFlatSlabBottom() As Boolean
        ' An upper bound of 4 gives five points, ordered left coping, left break, middle, right
        ' break, right coping.
        Dim deckLines(4) As MicroStationDGN.Point3d
        deckLines(0) = leftElements.LowerCopingPt
        deckLines(1) = leftElements.LowerBreakPt
        deckLines(2) = midLowerBreakPt
        deckLines(3) = rightElements.LowerBreakPt
        deckLines(4) = rightElements.LowerCopingPt
        ' CreateLineElement1 builds one line string through the points in array order, so the
        ' whole slab bottom is a single element on the deck level.
        Dim dgnEl As MicroStationDGN.LineElement = oMSApp.CreateLineElement1(Nothing, deckLines)
        dgnEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
        oMSApp.ActiveModelReference.AddElement(dgnEl)

    End Function

    ''' <summary>
    ''' Fills BeamList by position. The first index takes LeftFasciaBeam, the last takes
    ''' RightFasciaBeam, and every index between takes MainBeams.
    ''' </summary>
    Private Sub PopulateBeamList()
        Try
            ' ReDim discards any earlier contents. A count of zero gives an empty array (0 To -1),
            ' and the loop below then does nothing.
            ReDim BeamList(0 To meData.Beams.NumberOfBeams - 1)
            Dim i As Integer = 0
            Dim currentBeam As SuperSectionSettingsBeamStandardsConcreteBeamsBeam
            For i = 0 To meData.Beams.NumberOfBeams - 1
                ' Example with 4 beams: index 0 is left fascia, 1 and 2 are main, 3 is right
                ' fascia. With a single beam, index 0 matches this first test, so the lone beam is
                ' the left fascia.
                If i = 0 Then
                    currentBeam = Me.findBeam(meData.Beams.LeftFasciaBeam)
                    ' When findBeam returns Nothing, the slot stays Nothing, so code that reads
                    ' BeamList must allow for empty entries.
                    If Not currentBeam Is Nothing Then
                        BeamList(i) = New ConcreteBeamItem
                        BeamList(i).Beam = currentBeam
                        ' Every position, fascia or main, gets the same BuildUp value as its
                        ' BeamDrop.
                        BeamList(i).BeamDrop = meSettings.beamstandardsField.BuildUp
                    End If
                ElseIf i > 0 And i <> meData.Beams.NumberOfBeams - 1 Then
                    currentBeam = Me.findBeam(meData.Beams.MainBeams)
                    If Not currentBeam Is Nothing Then
                        BeamList(i) = New ConcreteBeamItem
                        BeamList(i).Beam = currentBeam
                        BeamList(i).BeamDrop = meSettings.beamstandardsField.BuildUp

                    End If
                ElseIf i = meData.Beams.NumberOfBeams - 1 Then
                    currentBeam = Me.findBeam(meData.Beams.RightFasciaBeam)
                    If Not currentBeam Is Nothing Then
                        BeamList(i) = New ConcreteBeamItem
                        BeamList(i).Beam = currentBeam
                        BeamList(i).BeamDrop = meSettings.beamstandardsField.BuildUp

                    End If
                End If
            Next i

        Catch ex As Exception
            ' Any exception ends the fill early and is reported with the method name, which can
            ' leave BeamList partly populated.
            MsgBox("Error in MicroStationElements.PopulateBeamList" + vbLf + ex.Message)
        End Try
    End Sub

End Class
