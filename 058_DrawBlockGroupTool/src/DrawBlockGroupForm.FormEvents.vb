' Event handlers for a Windows Forms dialog inside AutoCAD/Civil 3D that gathers the settings for
' placing groups of blocks along a picked curve. There are three block slots: upstream, center and
' downstream. For each slot, a browse button fills a drop-down from a pay-item window, and a
' change in the drop-down loads a preview image. Entity selection sets the shared CurveEntity and
' selAlignment fields. The begin and end point pickers need those fields and do nothing while
' CurveEntity is Nothing. The spacing choice switches which inputs apply, and the numeric boxes
' flag bad values by colour and by a message in their Tag.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports DrawBlockGroupTool.DataObject
Imports System.Drawing

Imports Autodesk.AutoCAD
Imports System.ComponentModel.Design

Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

#Region "Handles"
    ''' <summary>
    ''' Turns every downstream-slot control on or off together. When the slot is switched on, the
    ''' preview is rebuilt from whatever item the drop-down already holds, so no new pick is needed
    ''' to see it. Both branches end by refilling the spacing and justification lists, so their
    ''' contents are rebuilt each time the slot is toggled.
    ''' </summary>
    Private Sub CheckboxEnableDownstreamBlock_CheckedChanged(sender As Object, e As EventArgs) Handles CheckboxEnableDownstreamBlock.CheckedChanged
        If CheckboxEnableDownstreamBlock.Checked = True Then
            DropDownDownstreamBlock.Enabled = True
            TextBoxDownStreamBlockOffset.Enabled = True
            TextBoxDownstreamBlockSpacing.Enabled = True
            PictureBoxDownStreamBlock.Enabled = True
            DropDownDownstreamBlockPlacement.Enabled = True
            ButtonBrowseForDownstreamBlock.Enabled = True
            PictureBoxDownStreamBlock.Image = GetBlockImage(DropDownDownstreamBlock, DropDownDownstreamBlock.SelectedItem)
        Else
            DropDownDownstreamBlock.Enabled = False
            TextBoxDownStreamBlockOffset.Enabled = False
            TextBoxDownstreamBlockSpacing.Enabled = False
            PictureBoxDownStreamBlock.Enabled = False
            DropDownDownstreamBlockPlacement.Enabled = False
            ButtonBrowseForDownstreamBlock.Enabled = False
            PictureBoxDownStreamBlock.Image = Nothing
        End If

        ' Runs after the enabled states are set, so both fill routines see the new state of the
        ' downstream controls.
        FillSpacingDropDown()
        FillJustificationBlockDropdownList()
    End Sub
    ''' <summary>
    ''' One handler serves all three browse buttons and picks the slot by the sender's Name string.
    ''' A button renamed in the designer would match no Case and would silently do nothing. The
    ''' pay-item window is shown modally. Only an OK result changes anything, and Cancel leaves the
    ''' drop-downs and selected blocks as they were.
    ''' </summary>
    Private Sub BrowseForBlock_Event(sender As Object, e As EventArgs) Handles ButtonBrowseForDownstreamBlock.Click, ButtonBrowseForCenterBlock.Click, ButtonBrowseForUpstreamBlock.Click
        Dim senderbutton = TryCast(sender, Button)
        Dim payItemDatabase As New PayItemDatabaseWindow()

        If senderbutton IsNot Nothing Then
            Dim newBlockCollection = New Blocks
            Dim strDirectory = String.Empty

            Dim fBlock = New OpenFileDialog
            Try

                ' Any result other than OK leaves through Exit Sub. Because this is inside the
                ' Try, the Finally block still disposes both dialog objects.
                If payItemDatabase.ShowDialog() = DialogResult.OK Then
                    newBlockCollection = payItemDatabase.BlockCollection
                Else
                    Exit Sub
                End If

                Select Case senderbutton.Name
                    Case "ButtonBrowseForUpstreamBlock"
                        ' The slot's selected block is replaced only when the window returned one,
                        ' so the earlier selection survives an OK with nothing picked. The picture
                        ' is cleared before the refill so a stale preview is not left showing. The
                        ' image is set again by BlockDropDown_SelectedIndexChanged when the
                        ' drop-down's selection changes.
                        If Not payItemDatabase.SelectedBlock Is Nothing Then
                            UpstreamSelectedBlock = payItemDatabase.SelectedBlock
                        End If
                        PictureBoxUpstreamBlock.Image = Nothing
                        FillUpstreamBlockDropDown(newBlockCollection)

                    Case "ButtonBrowseForCenterBlock"
                        If Not payItemDatabase.SelectedBlock Is Nothing Then
                            CenterSelectedBlock = payItemDatabase.SelectedBlock
                        End If
                        PictureBoxCenterBlock.Image = Nothing
                        FillCenterBlockDropDown(newBlockCollection)

                    Case "ButtonBrowseForDownstreamBlock"
                        If Not payItemDatabase.SelectedBlock Is Nothing Then
                            DownstreamSelectedBlock = payItemDatabase.SelectedBlock
                        End If
                        PictureBoxDownStreamBlock.Image = Nothing
                        FillDownstreamBlockDropDown(newBlockCollection)
                End Select
            Catch ex As Exception
                ' Errors from the window or from the fill routines are reported here and not
                ' rethrown. The Finally block still disposes the dialogs.
                MessageBox.Show("An error occurred looking for blocks: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                fBlock.Dispose()
                payItemDatabase.Dispose()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Shared by the three block drop-downs. It looks up the selected item's BlockName in that
    ''' slot's collection, sets the tooltip to the item's display text, asks the block to load its
    ''' preview and shows it. A block with no preview gets a fresh copy of the NoImageFound
    ''' resource. Every failure is swallowed, so a bad lookup simply leaves the picture and tooltip
    ''' unchanged.
    ''' </summary>
    Private Sub BlockDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownDownstreamBlock.SelectedIndexChanged, DropDownCenterBlock.SelectedIndexChanged, DropDownUpstreamBlock.SelectedIndexChanged
        Try
            Dim senderbox = TryCast(sender, ComboBox)
            Dim blockCollectionIcon As Bitmap = Nothing
            ' Left as Nothing when the lookup throws before assignment. The disposal test after
            ' the Select Case relies on that.
            Dim getIconBlock As Block

            ' Each call makes its own Bitmap copy of the resource, so the fallback can be handed
            ' to a block or disposed without affecting later calls. If the copy fails, the
            ' fallback stays Nothing.
            Try
                blockCollectionIcon = New Bitmap(My.Resources.NoImageFound)
            Catch ex As Exception
            End Try

            If Not senderbox Is Nothing Then

                Select Case senderbox.Name
                    Case "DropDownUpstreamBlock"
                        Try
                            ' With no selected item, the cast yields Nothing and reading BlockName
                            ' throws. The empty Catch below absorbs this, so clearing a drop-down
                            ' does not raise an error.
                            getIconBlock = UpstreamBlockCollection.GetBlockByBlockName(CType(DropDownUpstreamBlock.SelectedItem, Block).BlockName)
                            ToolTipUpStreamBlock.SetToolTip(DropDownUpstreamBlock, (CType(DropDownUpstreamBlock.SelectedItem, Block)).BlockDisplayMember)
                            getIconBlock.GetBlockPreviewIcon()
                            If getIconBlock.BlockPreviewIcon Is Nothing Then getIconBlock.BlockPreviewIcon = blockCollectionIcon
                            PictureBoxUpstreamBlock.Image = getIconBlock.BlockPreviewIcon
                        Catch ex As Exception

                        End Try
                    Case "DropDownCenterBlock"
                        Try
                            getIconBlock = CenterBlockCollection.GetBlockByBlockName(CType(DropDownCenterBlock.SelectedItem, Block).BlockName)
                            ToolTipCenterBlock.SetToolTip(DropDownCenterBlock, (CType(DropDownCenterBlock.SelectedItem, Block)).BlockDisplayMember)
                            getIconBlock.GetBlockPreviewIcon()
                            If getIconBlock.BlockPreviewIcon Is Nothing Then getIconBlock.BlockPreviewIcon = blockCollectionIcon
                            PictureBoxCenterBlock.Image = getIconBlock.BlockPreviewIcon
                        Catch ex As Exception

                        End Try
                    Case "DropDownDownstreamBlock"
                        Try
                            getIconBlock = DownstreamBlockCollection.GetBlockByBlockName(CType(DropDownDownstreamBlock.SelectedItem, Block).BlockName)
                            ToolTipDownStreamBlock.SetToolTip(DropDownDownstreamBlock, (CType(DropDownDownstreamBlock.SelectedItem, Block)).BlockDisplayMember)
                            getIconBlock.GetBlockPreviewIcon()
                            If getIconBlock.BlockPreviewIcon Is Nothing Then getIconBlock.BlockPreviewIcon = blockCollectionIcon
                            PictureBoxDownStreamBlock.Image = getIconBlock.BlockPreviewIcon
                        Catch ex As Exception

                        End Try
                End Select
                ' The fallback bitmap is disposed only if no block took it. Example: if the block
                ' loaded its own icon, or the lookup failed, the copy is unused and is disposed.
                ' If the block had no icon, the copy is now its BlockPreviewIcon and the picture
                ' box's image, so it must stay alive.
                If blockCollectionIcon IsNot Nothing AndAlso (getIconBlock Is Nothing OrElse getIconBlock.BlockPreviewIcon IsNot blockCollectionIcon) Then
                    blockCollectionIcon.Dispose()
                End If
            End If
        Catch ex As CivilException
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Hides the form so the user can pick in the drawing. The pick is made under a document lock
    ''' and a transaction, and the form is shown again in Finally. On success it stores the curve in
    ''' CurveEntity and stores selAlignment only when the curve is a Civil alignment. Both point
    ''' boxes are then seeded with the curve's start and end, and the associated-alignment list is
    ''' refreshed.
    ''' </summary>
    Private Sub ButtonSelectEntity_Click(sender As Object, e As EventArgs) Handles ButtonSelectEntity.Click
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = doc.Database
        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = doc.Editor

        Try
            LabelEntitySelected.Text = ""
            CleanUpDoc()

            Using acDocLock As DocumentLock = doc.LockDocument
                Using acTrans As Transaction = db.TransactionManager.StartTransaction()
                    Me.Hide()

                    ' Cleared before the prompt so that a failed or empty pick leaves CurveEntity
                    ' as Nothing, which makes the begin and end point pickers do nothing.
                    CurveEntity = Nothing
                    Dim sEntity As SelectedEntity = PromptForEntityEndingEventHandler.GetEntity(doc, acTrans, "Select an object")
                    ' CType throws if the picked object is not a Curve. The outer Catch reports
                    ' that as a selection problem and the form is still shown again.
                    CurveEntity = CType(sEntity.SelectedObject, Curve)

                    If Not CurveEntity Is Nothing Then
                        ' TryCast gives Nothing for any curve that is not a Civil alignment. That
                        ' choice decides below between station text and plain coordinate text.
                        selAlignment = TryCast(CurveEntity, Autodesk.Civil.DatabaseServices.Alignment)
                        If sEntity.Remove Then
                            ExternalCollection.Add(CurveEntity.Id)
                        End If
                        ed.WriteMessage(vbCrLf & "Selected " & sEntity.Message & vbCrLf)

                        ' The highlight stays on after the transaction commits so the chosen curve
                        ' remains marked in the drawing. It is removed only on the error path
                        ' below.
                        CurveEntity.Highlight()

                        LabelEntitySelected.Text = sEntity.Message

                        If Not selAlignment Is Nothing Then
                            ' The custom format inserts a literal "+" between digit groups: a
                            ' station of 1234.5 shows as "12+34.50", 1234 as "12+34.00", and
                            ' 12345.67 as "123+45.67". The text is for display only; the Tag carries the
                            ' actual Point3d.
                            TextBoxBeginPoint.Text = String.Format("{0}", selAlignment.StartingStation.ToString("00+00.00"))
                            TextBoxBeginPoint.Tag = CType(selAlignment, Curve).StartPoint

                            TextBoxEndPoint.Text = String.Format("{0}", selAlignment.EndingStation.ToString("00+00.00"))
                            TextBoxEndPoint.Tag = CType(selAlignment, Curve).EndPoint
                        Else
                            ' For a plain curve the text shows coordinates with up to two
                            ' decimals. "0.##" drops trailing zeros, so X = 12.5 shows "12.5" and
                            ' X = 3 shows "3", while the Tag keeps the full-precision Point3d.
                            TextBoxBeginPoint.Text = String.Format("({0}, {1}, {2})", CurveEntity.StartPoint.X.ToString("0.##"), CurveEntity.StartPoint.Y.ToString("0.##"), CurveEntity.StartPoint.Z.ToString("0.##"))
                            TextBoxBeginPoint.Tag = CurveEntity.StartPoint

                            TextBoxEndPoint.Text = String.Format("({0}, {1}, {2})", CurveEntity.EndPoint.X.ToString("0.##"), CurveEntity.EndPoint.Y.ToString("0.##"), CurveEntity.EndPoint.Z.ToString("0.##"))
                            TextBoxEndPoint.Tag = CurveEntity.EndPoint
                        End If
                    Else
                        ed.WriteMessage(vbCrLf & "No entity selected, or selected entity could not be processed." & vbCrLf)
                    End If
                    ' Commits even when nothing usable was picked. The transaction only reads and
                    ' highlights, so committing just closes it normally.
                    acTrans.Commit()

                End Using
            End Using


            ' Runs after the lock and transaction are released, and only when no exception was
            ' raised. It fills the list from the curve that was just picked.
            FillAssociatedAlignmentDropDownList()
        Catch ex As Exception
            Dim msg = String.Format("Problem selecting element: " & vbCrLf & vbCrLf & ex.Message)
            MessageBox.Show(msg, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Removes the highlight from a curve that was set before the failure, so a failed pick
            ' does not leave the drawing marked.
            If Not CurveEntity Is Nothing Then CurveEntity.Unhighlight()

        Finally
            ' Being in Finally, the form reappears whether the pick succeeded, was cancelled or
            ' threw.
            MyBase.Show()
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user pick the begin point on the curve already chosen.
    ''' SelectPointOnCurve_PointMonitor is attached only for the duration of the prompt. Without a
    ''' selected curve it only commits and shows the form again. The end point handler repeats the
    ''' same steps separately, so a change here must be copied there.
    ''' </summary>
    Private Sub ButtonSelectBeginPoint_Click(sender As Object, e As EventArgs) Handles ButtonSelectBeginPoint.Click
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = ed.Document.Database

        Try
            Me.Hide()

            Using acDocLock As DocumentLock = doc.LockDocument
                Using trans1 As Transaction = db.TransactionManager.StartTransaction()
                    If Not CurveEntity Is Nothing Then
                        ' The monitor is attached only while a curve exists. The RemoveHandler in
                        ' Finally runs on every path, so the monitor never outlives this prompt.
                        AddHandler ed.PointMonitor, AddressOf SelectPointOnCurve_PointMonitor

                        Dim opts2 As PromptOptions = New PromptPointOptions("")
                        opts2.Message = vbCrLf & "Select a point: "
                        Dim res2 As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point: ")
                        ' Passing False snaps the pick to the curve itself and not to its
                        ' extension. A pick beyond either end lands on that end point.
                        pointOnCurve = CurveEntity.GetClosestPointTo(res2.Value, False)
                        ed.WriteMessage(vbCrLf)
                        ' On a cancelled or failed prompt the text and Tag are not updated.
                        ' Finally still detaches the monitor and shows the form, and the Using
                        ' blocks dispose the uncommitted transaction.
                        If res2.Status <> PromptStatus.OK Then Exit Sub

                        If Not selAlignment Is Nothing Then
                            ' Station is the distance along the alignment from its start plus
                            ' StartingStation; with StartingStation 1000 and a pick 234.5
                            ' along, the box shows "12+34.50".
                            TextBoxBeginPoint.Text = String.Format("{0}", (selAlignment.GetDistAtPoint(pointOnCurve) + selAlignment.StartingStation).ToString("00+00.00"))
                            TextBoxBeginPoint.Tag = pointOnCurve
                        Else
                            ed.WriteMessage(String.Format(vbCrLf & "Selected Point: ({0}, {1}, {2}){3}", pointOnCurve.X, pointOnCurve.Y, pointOnCurve.Z, vbCrLf))
                            TextBoxBeginPoint.Text = String.Format("({0}, {1}, {2})", pointOnCurve.X.ToString("0.##"), pointOnCurve.Y.ToString("0.##"), pointOnCurve.Z.ToString("0.##"))
                            ' For a plain curve the Tag holds the snapped Point3d, and the text
                            ' shows it rounded to two decimals.
                            TextBoxBeginPoint.Tag = pointOnCurve
                        End If
                    End If

                    ' Queues a graphics refresh so the drawing display is updated once the
                    ' transaction commits.
                    trans1.TransactionManager.QueueForGraphicsFlush()

                    trans1.Commit()
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("Could not select begin point: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As CivilException
            MessageBox.Show("Could not select begin point: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("Could not select begin point: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Detaches the monitor on every exit path, including the early Exit Sub and any caught
            ' exception.
            RemoveHandler ed.PointMonitor, AddressOf SelectPointOnCurve_PointMonitor
            MyBase.Show()
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors ButtonSelectBeginPoint_Click for the end point. It uses the same snapping, the same
    ''' station formula for alignments and the same cleanup, but writes to TextBoxEndPoint.
    ''' </summary>
    Private Sub ButtonSelectEndPoint_Click(sender As Object, e As EventArgs) Handles ButtonSelectEndPoint.Click
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = ed.Document.Database

        Try
            Me.Hide()

            Using acDocLock As DocumentLock = doc.LockDocument
                Using trans1 As Transaction = db.TransactionManager.StartTransaction()
                    If Not CurveEntity Is Nothing Then
                        AddHandler ed.PointMonitor, AddressOf SelectPointOnCurve_PointMonitor

                        Dim res2 As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point: ")
                        ' As with the begin point, the pick snaps to the curve without extending
                        ' it. A cancelled prompt exits before either the text box or its Tag
                        ' changes.
                        pointOnCurve = CurveEntity.GetClosestPointTo(res2.Value, False)
                        If res2.Status <> PromptStatus.OK Then Exit Sub

                        If Not selAlignment Is Nothing Then
                            ' Station is again the distance along the alignment from its start
                            ' plus StartingStation. Both end boxes therefore use one station
                            ' scale.
                            TextBoxEndPoint.Text = String.Format("{0}", (selAlignment.GetDistAtPoint(pointOnCurve) + selAlignment.StartingStation).ToString("00+00.00"))
                            TextBoxEndPoint.Tag = pointOnCurve
                        Else
                            ed.WriteMessage(String.Format(vbCrLf & "Point: ({0}, {1}, {2}){3}", pointOnCurve.X, pointOnCurve.Y, pointOnCurve.Z, vbCrLf))
                            TextBoxEndPoint.Text = String.Format("({0}, {1}, {2})", pointOnCurve.X.ToString("0.##"), pointOnCurve.Y.ToString("0.##"), pointOnCurve.Z.ToString("0.##"))
                            TextBoxEndPoint.Tag = pointOnCurve
                        End If
                    End If
                    trans1.TransactionManager.QueueForGraphicsFlush()

                    trans1.Commit()
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("Could not select end point: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As CivilException
            MessageBox.Show("Could not select end point: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("Could not select end point: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every exit path, so the point monitor is never left attached after the end
            ' point prompt.
            RemoveHandler ed.PointMonitor, AddressOf SelectPointOnCurve_PointMonitor
            MyBase.Show()
        End Try
    End Sub
    ''' <summary>
    ''' The comparison lower-cases the text, so "Relative" and "PERPENDICULAR" both match. Those two
    ''' orientations disable the angle box, and any other orientation enables it.
    ''' </summary>
    Private Sub DropDownAngleOrientation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownAngleOrientation.SelectedIndexChanged
        If DropDownAngleOrientation.SelectedItem.ToString.ToLower = "relative" Or DropDownAngleOrientation.SelectedItem.ToString.ToLower = "perpendicular" Then
            TextBoxAngle.Enabled = False
        Else
            TextBoxAngle.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Every branch of the spacing handler sets TextBoxAngle.Enabled to True. This handler switches
    ''' it back off while the orientation is relative or perpendicular, so the orientation rule
    ''' wins. Setting Enabled to False raises this event again, but the inner test is then false, so
    ''' it does not loop.
    ''' </summary>
    Private Sub TextBoxAngle_EnabledChanged(sender As Object, e As EventArgs) Handles TextBoxAngle.EnabledChanged
        If DropDownAngleOrientation.Enabled = True Then
            If DropDownAngleOrientation.SelectedItem.ToString.ToLower = "relative" Or DropDownAngleOrientation.SelectedItem.ToString.ToLower = "perpendicular" Then
                If TextBoxAngle.Enabled = True Then TextBoxAngle.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each spacing mode enables only the inputs it uses. Even and Max Spacing disable
    ''' justification, and Even also disables both buffer distances. Once disables the spacing
    ''' amount and every end point input. Each Vertex and End Points disable all begin and end
    ''' inputs and the spacing amount. Any unlisted text falls to Case Else, which disables only the
    ''' spacing amount.
    ''' </summary>
    Private Sub DropDownSpacing_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownSpacing.SelectedIndexChanged
        Select Case DropDownSpacing.SelectedItem
            Case "Increment"
                TextBoxSpacingAmount.Enabled = True
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = True
                TextBoxEndPoint.Enabled = True
                TextBoxEndPointBufferDistance.Enabled = True
                ' Setting the angle box to enabled raises TextBoxAngle_EnabledChanged, which may
                ' turn it straight back off for a relative or perpendicular orientation.
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = True
                DropDownJustification.Enabled = True
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = True
            Case "Even"
                TextBoxSpacingAmount.Enabled = True
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = False
                TextBoxEndPoint.Enabled = True
                TextBoxEndPointBufferDistance.Enabled = False
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = False
                DropDownJustification.Enabled = False
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = True
            Case "Max Spacing"
                TextBoxSpacingAmount.Enabled = True
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = True
                TextBoxEndPoint.Enabled = True
                TextBoxEndPointBufferDistance.Enabled = True
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = False
                DropDownJustification.Enabled = False
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = True
            Case "Once"
                TextBoxSpacingAmount.Enabled = False
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = True
                TextBoxEndPoint.Enabled = False
                TextBoxEndPointBufferDistance.Enabled = False
                TextBoxAngle.Enabled = True
                DropDownAngleOrientation.Enabled = True
                DropDownBlockToJustify.Enabled = True
                DropDownJustification.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = False
            Case "Each Vertex"
                TextBoxSpacingAmount.Enabled = False
                TextBoxBeginPoint.Enabled = False
                TextBoxBeginPointBufferDistance.Enabled = False
                TextBoxEndPoint.Enabled = False
                TextBoxEndPointBufferDistance.Enabled = False
                TextBoxAngle.Enabled = False
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = False
                DropDownJustification.Enabled = False
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = False
                ButtonSelectEndPoint.Enabled = False
            Case "End Points"
                TextBoxSpacingAmount.Enabled = False
                TextBoxBeginPoint.Enabled = False
                TextBoxBeginPointBufferDistance.Enabled = False
                TextBoxEndPoint.Enabled = False
                TextBoxEndPointBufferDistance.Enabled = False
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = False
                DropDownJustification.Enabled = False
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = False
                ButtonSelectEndPoint.Enabled = False
            Case Else
                TextBoxSpacingAmount.Enabled = False
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = True
                TextBoxEndPoint.Enabled = True
                TextBoxEndPointBufferDistance.Enabled = True
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = True
                DropDownJustification.Enabled = True
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = True
        End Select
    End Sub
    ''' <summary>
    ''' One validator serves all nine numeric boxes. A value that is not numeric, including empty
    ''' text, or that is negative gets bold red text on a light yellow background and an error
    ''' message in its Tag. A valid value gets the default colours back and its Tag set to Nothing.
    ''' Example: "abc" and "-2" are both flagged, while "3.5" is restored to normal.
    ''' </summary>
    Private Sub NumericTextBoxChanged(sender As Object, e As EventArgs) Handles TextBoxDownStreamBlockOffset.TextChanged, TextBoxDownstreamBlockSpacing.TextChanged, TextBoxCenterBlockOffset.TextChanged, TextBoxUpstreamBlockSpacing.TextChanged, TextBoxUpstreamBlockOffset.TextChanged, TextBoxEndPointBufferDistance.TextChanged, TextBoxBeginPointBufferDistance.TextChanged, TextBoxAngle.TextChanged, TextBoxSpacingAmount.TextChanged
        Dim senderText = TryCast(sender, TextBox)

        If Not senderText Is Nothing Then
            Dim txtValue As String
            txtValue = senderText.Text
            If Not IsNumeric(txtValue) Then
                ' A new Font is built from the box's current font with the chosen style. Any other
                ' font settings the box already had are therefore kept.
                senderText.Font = New Font(senderText.Font, FontStyle.Bold)
                senderText.ForeColor = Color.Red
                senderText.BackColor = Color.LightYellow
                senderText.Tag = "value must be a positive number"
            ElseIf CDbl(txtValue) < 0 Then
                senderText.Font = New Font(senderText.Font, FontStyle.Bold)
                senderText.ForeColor = Color.Red
                senderText.BackColor = Color.LightYellow
                senderText.Tag = "value must be greater than zero"
            Else 'If no errors 
                senderText.Font = New Font(senderText.Font, FontStyle.Regular)
                ' The default colours come from the form's stored fields, not from fixed colours,
                ' so a valid box returns to whatever colours it started with.
                senderText.ForeColor = defaultTextBoxForeColor
                senderText.BackColor = defaultTextBoxBackColor
                senderText.Tag = Nothing
            End If
        End If
    End Sub

#End Region
End Class
