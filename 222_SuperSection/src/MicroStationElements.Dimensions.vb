' Draws dimensions, notes and slope labels for the superstructure cross section into the active
' MicroStation model, using the MicroStationDGN API and simulated key-ins. DimensionDeck builds
' rows of chained dimensions above the slab and under the centerline area, places a centerline
' note, rebar dimensions and a cover/thickness callout. DimensionBeams chains dimensions under the
' girders, and PlaceSlopeCells places rotated slope-label cells through editSlopeCell. Every
' dimension goes through createDimensionElement, which applies the configured dimension style and
' level before adding the element. The routines read shared geometry (leftElements, rightElements,
' pglPts, midBreakPt, BeamList, drawingScale, meData, meSettings), which must already be computed.
' They also change the active text style, dimension style and level as a side effect, so call
' order affects later placement.
Partial Friend Class MicroStationElements

#Region "variables..."


#End Region

#Region "properties..."

#End Region

#Region "subroutines..."


    ''' <summary>
    ''' Each dimension row is built as an ordered left-to-right chain of points in pelLineColl, and
    ''' every consecutive pair becomes one dimension. Any exception aborts the rest of the routine
    ''' and only shows a message box.
    ''' </summary>
    Private Sub DimensionDeck()
        Dim I As Integer
        Dim currentPt As MicroStationDGN.Point3d
        Dim notePt As MicroStationDGN.Point3d
        Dim yProfile As Double
        Dim lineOffset As Double

        Dim pelLineColl As New List(Of MicroStationDGN.Point3d)

        Try
            ' Dim the Upper Slab Surface
            If Me.leftElements.UpperCopingPt.Y > Me.rightElements.UpperCopingPt.Y Then
                ' The overall row sits above whichever upper coping point is higher, offset by the
                ' scaled extension. For example, left Y 1.2, right Y 0.8, extension 2 and scale
                ' 0.5 give yProfile = 1.2 + 1.0 = 2.2.
                yProfile = Me.leftElements.UpperCopingPt.Y + (Me.dimRoadSurfaceExtensionLength * Me.drawingScale)
            Else
                yProfile = Me.rightElements.UpperCopingPt.Y + (Me.dimRoadSurfaceExtensionLength * Me.drawingScale)
            End If

            ' This is the overall width dimension from left to right upper coping, with height
            ' yProfile and no override text.
            Me.createDimensionElement(Me.leftElements.UpperCopingPt,
                                      Me.rightElements.UpperCopingPt,
                                      yProfile, "")

            'construct the dimension collection
            lineOffset = yProfile
            ' lineOffset keeps the overall row height because yProfile is reused inside the loops
            ' below. The chain starts at the left upper coping point.
            pelLineColl.Add(leftElements.UpperCopingPt)

            'add pedestrianBarrier point
            If Not leftElements.barrier Is Nothing AndAlso
                                      Not leftElements.pedBikeBarrier Is Nothing Then
                ' When both left barriers exist, three points are added in left-to-right order.
                ' They are the ped/bike barrier front, the barrier rear (gutter X minus
                ' RearDimPointX) and the barrier front at the gutter.
                currentPt.X = leftElements.PedBikeBarrierPt.X
                currentPt.Y = leftElements.PedBikeBarrierPt.Y + leftElements.pedBikeBarrier.FrontDimPointY
                pelLineColl.Add(currentPt)

                currentPt.X = leftElements.GutterPt.X - leftElements.barrier.RearDimPointX
                currentPt.Y = leftElements.GutterPt.Y + leftElements.barrier.RearDimPointY
                pelLineColl.Add(currentPt)

                currentPt.X = leftElements.GutterPt.X
                currentPt.Y = leftElements.GutterPt.Y + leftElements.barrier.FrontDimPointY
                pelLineColl.Add(currentPt)
            ElseIf Not leftElements.pedBikeBarrier Is Nothing And
                        Me.meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") Then
                ' With only a ped/bike barrier and no raised sidewalk, a single point is added at
                ' the barrier X but at gutter elevation. Because And does not short-circuit,
                ' RaisedSidewalk is read even when pedBikeBarrier is Nothing, so it must not be
                ' Nothing.
                currentPt.X = leftElements.PedBikeBarrierPt.X
                currentPt.Y = leftElements.GutterPt.Y + leftElements.pedBikeBarrier.FrontDimPointY
                pelLineColl.Add(currentPt)
            End If

            If Not rightElements.barrier Is Nothing Then
                ' The right side is added in mirror order, barrier front first, then barrier rear,
                ' then the ped/bike barrier, so the chain stays ordered left to right.
                currentPt.X = rightElements.GutterPt.X - rightElements.barrier.FrontDimPointX
                currentPt.Y = rightElements.GutterPt.Y + rightElements.barrier.FrontDimPointY
                pelLineColl.Add(currentPt)

                currentPt.X = rightElements.GutterPt.X + rightElements.barrier.RearDimPointX
                currentPt.Y = rightElements.GutterPt.Y + rightElements.barrier.RearDimPointY
                pelLineColl.Add(currentPt)

                If Not rightElements.pedBikeBarrier Is Nothing Then
                    currentPt.X = rightElements.PedBikeBarrierPt.X
                    currentPt.Y = rightElements.PedBikeBarrierPt.Y + rightElements.pedBikeBarrier.FrontDimPointY
                    pelLineColl.Add(currentPt)
                End If
            ElseIf Not rightElements.pedBikeBarrier Is Nothing And
                           Me.meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") Then
                currentPt.X = rightElements.PedBikeBarrierPt.X
                currentPt.Y = rightElements.GutterPt.Y + rightElements.pedBikeBarrier.FrontDimPointY
                pelLineColl.Add(currentPt)
            End If

            ' The chain ends at the right upper coping. With no barriers the list holds only the
            ' two coping points, and the loop is skipped because the overall dimension already
            ' covers that span.
            pelLineColl.Add(rightElements.UpperCopingPt)

            If pelLineColl.Count > 2 Then
                For I = 0 To pelLineColl.Count - 2
                    ' Each segment height is relative to its start point: lineOffset minus the
                    ' point's Y minus 2. For example, lineOffset 2.2 and point Y 0.5 give 2.2 -
                    ' 0.5 - 2 = -0.3.
                    yProfile = lineOffset - pelLineColl.Item(I).Y - 2
                    createDimensionElement(pelLineColl.Item(I),
                            pelLineColl.Item(I + 1),
                            yProfile, "")
                Next
            End If

            'reset the text style for the labels
            Dim oTextStyle As MicroStationDGN.TextStyle = Me.oMSApp.ActiveDesignFile.TextStyles.Find(Me.meSettings.SuperSectionSettingsSymbologiesField.TextStyle)
            ' If the configured text style exists, it is set to left-center justification, saved
            ' with the TEXTSTYLE SAVEALL key-in and made active for later text. If it is missing,
            ' oTextStyle stays Nothing, and the callout label below falls back to the active
            ' style.
            If Not oTextStyle Is Nothing Then
                oTextStyle.Justification = MicroStationDGN.MsdTextJustification.msdTextJustificationLeftCenter
                Me.oMSApp.CadInputQueue.SendCommand("TEXTSTYLE SAVEALL")
                Me.oMSApp.ActiveSettings.TextStyle = oTextStyle
            End If

            'now dimension the footings
            pelLineColl.Clear()

            ' The second row uses three points at the same elevation, pglPts(1).Y - 2: the left
            ' gutter X, pglPts(0).X and the right gutter X. That gives two dimensions, and pglPts
            ' needs at least two entries.
            notePt.X = leftElements.GutterPt.X
            notePt.Y = pglPts(1).Y - 2
            pelLineColl.Add(notePt)

            notePt.X = pglPts(0).X
            notePt.Y = pglPts(1).Y - 2
            pelLineColl.Add(notePt)

            notePt.X = rightElements.GutterPt.X
            notePt.Y = pglPts(1).Y - 2
            pelLineColl.Add(notePt)

            If pelLineColl.Count > 2 Then
                For I = 0 To pelLineColl.Count - 2
                    yProfile = lineOffset - pelLineColl.Item(I).Y - 6
                    createDimensionElement(pelLineColl.Item(I),
                                      pelLineColl.Item(I + 1),
                                      0, "")
                Next
            End If

            ' The note style is activated both by key-in and, when found, through ActiveSettings.
            ' Manual text position lets the data points sent below fix where the note text lands.
            Dim oDimStyle As MicroStationDGN.DimensionStyle = Me.oMSApp.ActiveDesignFile.DimensionStyles.Find("Note-Arrow_TTF")
            Me.oMSApp.CadInputQueue.SendCommand("dimstyle active Note-Arrow_TTF")
            'need to update the settings...
            If Not oDimStyle Is Nothing Then
                Me.oMSApp.ActiveSettings.DimensionStyle = oDimStyle
                Me.oMSApp.ActiveSettings.DimensionStyle.TextPosition = MicroStationDGN.MsdDimPlacementTextPosition.msdDimPlacementTextPositionManual
            End If

            ' The centerline note is placed by driving the UI queue in a fixed order. It loads
            ' DIMTOOL, starts the place-note command, sends the text to WORDPROC and then sends
            ' data points. Reordering these steps changes what the command receives.
            Me.oMSApp.CadInputQueue.SendCommand("MDL LOAD DIMTOOL")
            Me.oMSApp.CadInputQueue.SendCommand("WORDPROCESSOR PLACE NOTE ICON")
            Me.oMSApp.CadInputQueue.SendMessageToApplication("WORDPROC", "firstline  ")
            ' Route Centerline Location....
            notePt.Y = Me.pglPts(1).Y - 4
            notePt.X = Me.pglPts(1).X
            Me.oMSApp.CadInputQueue.SendDataPoint(notePt, Me.oMSApp.CommandState.LastView)
            notePt.Y = Me.pglPts(1).Y - 3.75
            notePt.X = Me.pglPts(1).X + 1.0
            Me.oMSApp.CadInputQueue.SendDataPoint(notePt, Me.oMSApp.CommandState.LastView)
            notePt.Y = Me.pglPts(1).Y - 3.0
            notePt.X = Me.pglPts(1).X + 0.5
            Me.oMSApp.CadInputQueue.SendDataPoint(notePt, Me.oMSApp.CommandState.LastView)
            notePt.Y = Me.pglPts(1).Y - 2.75
            notePt.X = Me.pglPts(1).X + 2.5
            Me.oMSApp.CadInputQueue.SendDataPoint(notePt, Me.oMSApp.CommandState.LastView)
            notePt.Y = Me.pglPts(1).Y - 2.75
            notePt.X = Me.pglPts(1).X + 2.6
            Me.oMSApp.CadInputQueue.SendDataPoint(notePt, Me.oMSApp.CommandState.LastView)
            ' Reset ends the note command, and NULL clears the active command so later API
            ' placements are not fed into it.
            Me.oMSApp.CadInputQueue.SendReset()
            Me.oMSApp.CadInputQueue.SendCommand("NULL")


            'now find the bounds of the last element
            Dim tmpelm As MicroStationDGN.Element
            ' The note just placed is taken as the last valid element in the cache. If it is a
            ' cell, each text node inside it gets its first text element replaced by the
            ' centerline label, padded with spaces and right-justified. Exit While stops after
            ' that first line of each node, and the outer loop keeps scanning the cell's remaining
            ' sub-elements. If the element is not a cell, nothing is changed.
            tmpelm = Me.oMSApp.ActiveModelReference.GraphicalElementCache.GetLastValidElement
            If tmpelm.IsCellElement Then
                Dim celm As MicroStationDGN.CellElement = CType(tmpelm, MicroStationDGN.CellElement)
                Dim ciListEnum As MicroStationDGN.ElementEnumerator = celm.GetSubElements
                While ciListEnum.MoveNext
                    'This code specifies the cell I want to target for the string change.
                    'I must know where in the library the cell is located.
                    'Make sure that I know what the name of the string variable is and the 
                    'location of the string, then change that text to what I want.
                    If ciListEnum.Current.IsTextNodeElement Then
                        Dim ciNode As MicroStationDGN.TextNodeElement = ciListEnum.Current
                        Dim ciEnum As MicroStationDGN.ElementEnumerator = ciNode.GetSubElements
                        While ciEnum.MoveNext
                            Dim txtCenterline As MicroStationDGN.TextElement = ciEnum.Current
                            txtCenterline.Text = " " & Me.meData.Options.CenterlineLabel & " "
                            txtCenterline.TextStyle.Justification = MicroStationDGN.MsdTextJustification.msdTextJustificationRightCenter
                            txtCenterline.Rewrite()
                            ciNode.Rewrite()
                            Exit While
                        End While
                    End If
                End While
            End If


            Dim strLabel As String = ""
            Dim topCover As String = ""
            Dim botCover As String = ""
            Dim slabThk As String = ""

            'DIMENSION THE LONGITUDINAL STEEL
            strLabel = Me.meData.Options.LongitudinalBarQuantityLabel
            ' The label templates replace %%numbars and %%spacing tokens using the left side's bar
            ' count and spacing only. For example, "%%numbars Bars @ %%spacing" with 12 bars
            ' becomes "12 Bars @ " followed by the formatFeetInchString result.
            If strLabel.Contains("%%numbars") Then strLabel = strLabel.Replace("%%numbars", leftElements.numberLongitudinalBars.ToString)
            If strLabel.Contains("%%spacing") Then strLabel = strLabel.Replace("%%spacing", formatFeetInchString(leftElements.longitudinalSpacing))

            ' The longitudinal steel row sits 3 below lineOffset as three segments: coping to
            ' outer bar, bar to bar with the label, and bar to coping.
            Me.createDimensionElement(Me.leftElements.UpperCopingPt,
                                      Me.leftElements.outerLongitudinalSteelPt,
                                      lineOffset - 3, "")

            Me.createDimensionElement(Me.leftElements.outerLongitudinalSteelPt,
                                      Me.rightElements.outerLongitudinalSteelPt,
                                      lineOffset - 3, strLabel)

            Me.createDimensionElement(Me.rightElements.outerLongitudinalSteelPt,
                                      Me.rightElements.UpperCopingPt,
                                      lineOffset - 3, "")

            'DIMENSION THE CONTINUITY STEEL
            If Me.leftElements.numberContinuityBars > 0 Then
                ' Continuity steel is dimensioned only when the left side reports bars, one row
                ' lower at lineOffset - 5, with the same three-segment layout.
                strLabel = Me.meData.Options.ContinuityBarQuantityLabel
                If strLabel.Contains("%%numbars") Then strLabel = strLabel.Replace("%%numbars", leftElements.numberContinuityBars.ToString)
                If strLabel.Contains("%%spacing") Then strLabel = strLabel.Replace("%%spacing", formatFeetInchString(leftElements.continuitySpacing))

                Me.createDimensionElement(Me.leftElements.UpperCopingPt,
                                      Me.leftElements.outerContinuitySteelPt,
                                      lineOffset - 5, "")

                Me.createDimensionElement(Me.leftElements.outerContinuitySteelPt,
                                          Me.rightElements.outerContinuitySteelPt,
                                          lineOffset - 5, strLabel)
                Me.createDimensionElement(Me.rightElements.outerContinuitySteelPt,
                                          Me.rightElements.UpperCopingPt,
                                          lineOffset - 5, "")

            End If


            'add the notes for cover and slap thickness
            Dim oLevel As MicroStationDGN.Level = Me.oMSApp.ActiveDesignFile.Levels.Find(Me.meSettings.SuperSectionSettingsSymbologiesField.TextLevel)
            ' These strings are formatted here because they prefix the three callout lines built
            ' below.
            slabThk = formatFeetInchString((Me.meData.Slab.SlabThickness))

            topCover = formatFeetInchString(Me.meData.Reinforcing.SlabReinforcing.TopCover)
            botCover = formatFeetInchString(Me.meData.Reinforcing.SlabReinforcing.BottomCover)
            Dim oDimLevel As MicroStationDGN.Level = Me.oMSApp.ActiveDesignFile.Levels.Find(Me.meSettings.SuperSectionSettingsSymbologiesField.DimensionLevel)

            Dim startPt As MicroStationDGN.Point3d
            Dim endPt As MicroStationDGN.Point3d
            Dim labTextPt As MicroStationDGN.Point3d
            Dim labTextBasePt As MicroStationDGN.Point3d
            Dim labTextEndPt As MicroStationDGN.Point3d
            Dim labelPt As MicroStationDGN.Point3d
            Dim ltrLine As MicroStationDGN.LineElement
            Dim shoulderLine As MicroStationDGN.LineElement
            ' The callout is anchored at X = 1.5 on the right slab. Its top Y is the right slope
            ' times 1.5, and its bottom is one slab thickness lower. For example, slope -0.02 and
            ' thickness 0.75 give top -0.03 and bottom -0.78.
            startPt.X = 1.5
            startPt.Y = (meData.Slab.RightSlab.Slope * 1.5)
            endPt.X = startPt.X
            endPt.Y = startPt.Y - meData.Slab.SlabThickness

            ' The leader runs from 0.5 below the slab bottom to 3 above the slab top. A 0.5-long
            ' horizontal shoulder then leads to the label.
            labTextPt.X = startPt.X
            labTextPt.Y = endPt.Y - 0.5
            labTextBasePt.X = startPt.X
            labTextBasePt.Y = startPt.Y + 3

            labTextEndPt.X = labTextBasePt.X + 0.5
            labTextEndPt.Y = labTextBasePt.Y

            ltrLine = oMSApp.CreateLineElement2(Nothing, labTextPt, labTextBasePt)
            shoulderLine = oMSApp.CreateLineElement2(Nothing, labTextBasePt, labTextEndPt)


            Dim cellName As String = "Terminator-Arrow"
            Dim textCell As MicroStationDGN.CellElement

            ' Arrow cells are placed at the top and bottom of the slab, scaled by drawingScale on
            ' every axis and rotated -90 and +90 degrees about their own origins. A missing cell
            ' only shows a message, and the lines and text are still placed.
            Try
                textCell = oMSApp.CreateCellElement2(cellName,
                                startPt,
                                oMSApp.Point3dFromXYZ(CDbl(drawingScale.ToString), CDbl(drawingScale.ToString), CDbl(drawingScale.ToString)),
                                True,
                                oMSApp.Matrix3dIdentity)
                textCell.Rotate(startPt, 0, 0, (-90 * Math.PI / 180))
                Me.oMSApp.ActiveModelReference.AddElement(textCell)
                textCell = oMSApp.CreateCellElement2(cellName,
                                endPt,
                                oMSApp.Point3dFromXYZ(CDbl(drawingScale.ToString), CDbl(drawingScale.ToString), CDbl(drawingScale.ToString)),
                                True,
                                oMSApp.Matrix3dIdentity)
                textCell.Rotate(endPt, 0, 0, (90 * Math.PI / 180))
                Me.oMSApp.ActiveModelReference.AddElement(textCell)
            Catch ex As Exception
                MessageBox.Show("Could not fine cellname: " & cellName)
            End Try

            ' The active level is switched as well as the line levels, so later elements placed
            ' with active settings also land on the dimension level.
            If Not oDimLevel Is Nothing Then
                Me.oMSApp.ActiveSettings.Level = oDimLevel
                ltrLine.Level = oDimLevel
                shoulderLine.Level = oDimLevel
            End If

            Me.oMSApp.ActiveModelReference.AddElement(ltrLine)
            Me.oMSApp.ActiveModelReference.AddElement(shoulderLine)
            'create the text
            Me.oMSApp.ActiveSettings.TextStyle.Justification = MicroStationDGN.MsdTextJustification.msdTextJustificationLeftCenter
            labelPt.X = labTextEndPt.X + 0.1
            labelPt.Y = labTextEndPt.Y


            Dim label As MicroStationDGN.TextNodeElement
            ' The three-line label starts 0.1 right of the shoulder end. Each value string is
            ' joined directly to its caption, in the order top cover, thickness, bottom cover.
            label = oMSApp.CreateTextNodeElement1(
                                                            Nothing,
                                                            labelPt,
                                                            oMSApp.Matrix3dIdentity)
            ' This fallback means the height and line spacing used for the bracket below always
            ' come from some text style.
            If oTextStyle Is Nothing Then oTextStyle = Me.oMSApp.ActiveSettings.TextStyle
            oTextStyle.NodeJustification = MicroStationDGN.MsdTextJustification.msdTextJustificationLeftCenter
            label.AddTextLine(topCover & "Cover Top Steel")
            label.AddTextLine(slabThk & "Slab Thickness")
            label.AddTextLine(botCover & "Cover Bottom Steel")
            If Not oLevel Is Nothing Then label.Level = oLevel
            oMSApp.ActiveModelReference.AddElement(label)

            'add cover dimension
            startPt.X = labTextEndPt.X
            ' The vertical bracket at the shoulder end spans the scaled height of the three-line
            ' text block, split evenly above and below. For example, Height 0.1, NodeLineSpacing
            ' 0.05 and scale 10 give (0.3 + 0.1) / 2 * 10 = 2, so the bracket runs from Y+2 to
            ' Y-2.
            startPt.Y = labTextEndPt.Y + (((oTextStyle.Height * 3) + (oTextStyle.NodeLineSpacing * 2)) / 2) * Me.drawingScale
            endPt.X = startPt.X
            endPt.Y = labTextEndPt.Y - (((oTextStyle.Height * 3) + (oTextStyle.NodeLineSpacing * 2)) / 2) * Me.drawingScale

            Dim coverLine As MicroStationDGN.LineElement
            coverLine = oMSApp.CreateLineElement2(Nothing, startPt, endPt)
            If Not oDimLevel Is Nothing Then
                Me.oMSApp.ActiveSettings.Level = oDimLevel
                coverLine.Level = oDimLevel
            End If
            Me.oMSApp.ActiveModelReference.AddElement(coverLine)


        Catch ex As Exception
            ' Any failure above ends the routine here, so elements already added stay in the
            ' model.
            MsgBox("Error in MicroStationElements.DimensionDeck routine" & vbLf & ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    ''' <summary>
    ''' This is a single dimension chain along a common baseline below the lowest girder. It runs
    ''' from the left lower coping through each beam bottom (CenterPt.Y minus Height) to the right
    ''' lower coping. An empty BeamList fails at BeamList(0) and ends in the message box.
    ''' </summary>
    Private Sub DimensionBeams()
        Dim I As Integer
        Dim ptReference() As MicroStationDGN.Point3d = New MicroStationDGN.Point3d(1) {}
        Dim yPt As Double
        ' yMin starts at a large value so the first beam bottom always replaces it.
        Dim yMin As Double = 100000000
        Try

            For I = 0 To Me.BeamList.Length - 1
                If Me.BeamList(I).CenterPt.Y - Me.BeamList(I).Beam.Height < yMin Then
                    yMin = Me.BeamList(I).CenterPt.Y - Me.BeamList(I).Beam.Height
                End If
            Next

            ' The baseline is dropped below the lowest beam bottom. For example, bottoms at -3.5
            ' and -3.6 with extension 1 give yMin = -4.6.
            yMin -= Me.dimBeamExtensionLength

            ptReference(0) = leftElements.LowerCopingPt
            ptReference(1) = Me.oMSApp.Point3dFromXYZ(BeamList(0).CenterPt.X, BeamList(0).CenterPt.Y - BeamList(0).Beam.Height, 0)
            yPt = (ptReference(0).Y - yMin + dimBeamExtensionLength) * -1


            ' Heights are yMin minus the start point's Y, so every segment's dimension line lands
            ' at the same yMin level. For example, a start Y of -3.5 gives a height of -1.1.
            Me.createDimensionElement(leftElements.LowerCopingPt,
                                      Me.oMSApp.Point3dFromXYZ(BeamList(0).CenterPt.X, BeamList(0).CenterPt.Y - BeamList(0).Beam.Height, 0),
                                      (yMin - ptReference(0).Y), "")

            ' ptReference acts as a sliding pair: the previous beam bottom becomes the start and
            ' the next beam bottom becomes the end.
            For I = 0 To Me.BeamList.Length - 2
                ptReference(0) = ptReference(1)
                ptReference(1) = Me.oMSApp.Point3dFromXYZ(BeamList(I + 1).CenterPt.X, BeamList(I + 1).CenterPt.Y - BeamList(I + 1).Beam.Height, 0)
                yPt = yMin - ptReference(0).Y

                Me.createDimensionElement(ptReference(0),
                                          ptReference(1),
                                          yPt, "")
            Next

            ' The closing segment runs from the last beam bottom to the right lower coping.
            ptReference(0) = ptReference(1)
            ptReference(1) = rightElements.LowerCopingPt
            yPt = yMin - ptReference(0).Y

            Me.createDimensionElement(ptReference(0),
                          ptReference(1),
                          yPt, "")

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.DimensionBeams routine" & vbLf & ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' A slope cell is placed at the horizontal midpoint of each surface segment whose coping or
    ''' gutter width is positive, in the order left coping, left gutter, right gutter, right coping.
    ''' Each origin Y starts from the segment's left point, rises by half the segment width times
    ''' its slope and adds pbShift. For example, gutter X -10 and midBreak X 0 give xshift -5,
    ''' origin X -5 and Y = gutterY + 5 * deckSlope + 0.4.
    ''' </summary>
    Private Sub PlaceSlopeCells()
        Dim PTSharedCellOrigin As MicroStationDGN.Point3d
        Dim pbShift As Double = 0.4

        Try
            If Me.meData.Slab.LeftSlab.Coping > 0 Then
                Dim xshift As Double = (leftElements.PedBikeBarrierPt.X - leftElements.UpperBreakPt.X) / 2
                PTSharedCellOrigin.X = leftElements.PedBikeBarrierPt.X - xshift
                PTSharedCellOrigin.Y = leftElements.PedBikeBarrierPt.Y + (Math.Abs(xshift) * leftElements.sidewalkSlope) + pbShift
                Me.editSlopeCell(leftElements.sidewalkSlope, PTSharedCellOrigin)
            End If

            If Me.meData.Slab.LeftSlab.Gutter > 0 Then
                Dim xshift As Double = (leftElements.GutterPt.X - midBreakPt.X) / 2
                PTSharedCellOrigin.X = leftElements.GutterPt.X - xshift
                PTSharedCellOrigin.Y = leftElements.GutterPt.Y + (Math.Abs(xshift) * leftElements.deckSlope) + pbShift
                Me.editSlopeCell(leftElements.deckSlope, PTSharedCellOrigin)
            End If

            If Me.meData.Slab.RightSlab.Gutter > 0 Then
                Dim xshift As Double = (midBreakPt.X - rightElements.GutterPt.X) / 2
                PTSharedCellOrigin.X = midBreakPt.X - xshift
                PTSharedCellOrigin.Y = midBreakPt.Y + (Math.Abs(xshift) * rightElements.deckSlope) + pbShift
                Me.editSlopeCell(rightElements.deckSlope, PTSharedCellOrigin)
            End If

            If Me.meData.Slab.RightSlab.Coping > 0 Then
                Dim xshift As Double = (rightElements.UpperBreakPt.X - rightElements.PedBikeBarrierPt.X) / 2
                PTSharedCellOrigin.X = rightElements.UpperBreakPt.X - xshift
                PTSharedCellOrigin.Y = rightElements.UpperBreakPt.Y + (Math.Abs(xshift) * rightElements.sidewalkSlope) + pbShift
                Me.editSlopeCell(rightElements.sidewalkSlope, PTSharedCellOrigin)
            End If

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.PlaceSlopeCells routine" & vbLf & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Negative slopes use the right-hand cell and zero or positive slopes use the left-hand cell.
    ''' The cell is rotated by atan(slope) so its text follows the surface.
    ''' </summary>
    Private Sub editSlopeCell(ByVal slope As Double, ByVal pt As MicroStationDGN.Point3d)

        Dim iEnum As Long

        Try

            Dim cellAngle As Double = Math.Atan(slope)
            Dim cellName As String
            If slope < 0 Then cellName = "SS-Slope-Right" Else cellName = "SS-Slope-Left"

            Dim slopeCell As MicroStationDGN.CellElement
            Try
                slopeCell = Me.oMSApp.CreateCellElement2(cellName, pt, Me.oMSApp.Point3dFromXYZ(CDbl(drawingScale.ToString), CDbl(drawingScale.ToString), CDbl(drawingScale.ToString)), True, Me.oMSApp.Matrix3dIdentity)

                ' MoveToNextElement walks every component of the cell, and each text element's
                ' text is replaced with the slope value. The Double uses default string
                ' conversion, so -0.02 gives "Slope: -0.02Ft/Ft".
                While slopeCell.MoveToNextElement(True, iEnum)
                    If slopeCell.CopyCurrentElement.IsTextElement Then
                        Dim txtElm As MicroStationDGN.TextElement = slopeCell.CopyCurrentElement
                        Dim slpTxt As String = "Slope: " & slope & "Ft/Ft"
                        txtElm.Text = slpTxt
                        slopeCell.ReplaceCurrentElement(txtElm)
                    End If
                End While

                ' Rotation happens after the text edits and about the placement point, and only
                ' then is the cell added to the model.
                slopeCell.Rotate(pt, 0, 0, cellAngle)
                Me.oMSApp.ActiveModelReference.AddElement(slopeCell)
            Catch ex As Exception
                MessageBox.Show("Could not fine cellname: " & cellName)
            End Try




        Catch ex As Exception
            MsgBox("Error in MicroStationElements.editSlopeCell routine" & vbLf & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Creates a two-point size-arrow dimension with the given height and main text, on the
    ''' configured style and level, then adds it to the model and returns it. On an exception it
    ''' shows the style name in a message and returns Nothing.
    ''' </summary>
    Public Function createDimensionElement(ByVal startPt As MicroStationDGN.Point3d,
                                                   ByVal endPt As MicroStationDGN.Point3d,
                                                   ByVal height As Double,
                                                   ByVal text As String) As MicroStationDGN.DimensionElement
        Dim dimElement As MicroStationDGN.DimensionElement
        Dim dimStyle As MicroStationDGN.DimensionStyle = Nothing
        Try

            dimStyle = Me.oMSApp.ActiveDesignFile.DimensionStyles.Find(Me.meSettings.SuperSectionSettingsSymbologiesField.DimensionStyle)
            'need to update the settings...
            If Not dimStyle Is Nothing Then
                ' The style is imported before it is activated by key-in, and then it is also
                ' assigned through ActiveSettings.
                Me.oMSApp.CadInputQueue.SendCommand("dimstyle import " & dimStyle.Name)
                Me.oMSApp.CadInputQueue.SendCommand("dimstyle active " & dimStyle.Name)
                Me.oMSApp.ActiveSettings.DimensionStyle = dimStyle
                Dim activeStyleName As String = Me.oMSApp.ActiveSettings.DimensionStyle.Name
                Me.oMSApp.ActiveSettings.DimensionStyle = dimStyle
            End If

            ' The FILEDESIGN key-in saves the active settings before the element is created.
            Me.oMSApp.CadInputQueue.SendCommand("filedesign")
            dimElement = Me.oMSApp.CreateDimensionElement1(Nothing,
                                                           Me.oMSApp.Matrix3dIdentity,
                                                           MicroStationDGN.MsdDimType.msdDimTypeSizeArrow,
                                                           Nothing)

            ' Reference points 1 and 2 are the measured ends, and DimHeight offsets the dimension
            ' line from them.
            dimElement.InsertReferencePoint(Me.oMSApp.ActiveModelReference, 1, startPt)
            dimElement.InsertReferencePoint(Me.oMSApp.ActiveModelReference, 2, endPt)
            dimElement.DimHeight = height
            dimElement.PrimaryText(1, MicroStationDGN.MsdDimTextField.msdDimTextFieldMain) = text
            ' Annotation scale is written on the style object, so it also affects later dimensions
            ' that use this style.
            If Not dimStyle Is Nothing Then dimStyle.AnnotationScale = Me.drawingScale
            Dim oLevel As MicroStationDGN.Level = Me.oMSApp.ActiveDesignFile.Levels.Find(Me.meSettings.SuperSectionSettingsSymbologiesField.DimensionLevel)
            If Not oLevel Is Nothing Then
                Me.oMSApp.ActiveSettings.Level = oLevel
                dimElement.Level = oLevel
            End If
            Me.oMSApp.ActiveModelReference.AddElement(dimElement)
            createDimensionElement = dimElement


        Catch ex As Exception
            MsgBox("Error in MicroStationElements.createDimensionElement routine" & vbLf & ex.Message & vbLf & "Dimension Style: " & If(dimStyle Is Nothing, "", dimStyle.Name), MsgBoxStyle.Exclamation)
        End Try


    End Function

#End Region

End Class
