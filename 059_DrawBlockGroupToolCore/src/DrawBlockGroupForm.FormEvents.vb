' Handles the block-group form's user interactions. It turns the optional upstream and downstream
' block controls on and off, browses a pay-item database window for block collections, and
' refreshes block previews when a dropdown changes. It also picks a curve or alignment and then
' begin and end points in the drawing. The entity pick stores the curve in CurveEntity, and also
' in selAlignment when it is a Civil alignment; the point handlers read both and do nothing until
' an entity has been picked. Point text boxes show a station or rounded coordinates, while their
' Tag keeps the Point3d itself.
Option Explicit On

Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports DrawBlockToolUserControlsCore.Forms
Imports DrawBlockGroupToolCore.DataObject

Imports ApplicationServices = Autodesk.AutoCAD.ApplicationServices
Imports DatabaseServices = Autodesk.AutoCAD.DatabaseServices
Imports EditorInput = Autodesk.AutoCAD.EditorInput
Imports Exception = Autodesk.AutoCAD.Runtime.Exception
Imports Forms = System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Runtime.Forms


Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

#Region "Form Events"
    ''' <summary>
    ''' Checking the box enables every upstream control and restores the preview for the item
    ''' already selected; unchecking disables them and blanks the preview. On both paths the spacing
    ''' and justification lists are rebuilt afterwards, so they are refreshed whichever way the box
    ''' changed.
    ''' </summary>
    Private Sub CheckboxEnableUpstreamBlock_CheckedChanged(sender As Object, e As EventArgs) Handles CheckboxEnableUpstreamBlock.CheckedChanged
        If CheckboxEnableUpstreamBlock.Checked Then
            DropDownUpstreamBlock.Enabled = True
            TextBoxUpstreamBlockOffset.Enabled = True
            TextBoxUpstreamBlockSpacing.Enabled = True
            PictureBoxUpstreamBlock.Enabled = True
            DropDownUpstreamBlockPlacement.Enabled = True
            ButtonBrowseForUpstreamBlock.Enabled = True
            PictureBoxUpstreamBlock.Image = GetBlockImage(DropDownUpstreamBlock, DropDownUpstreamBlock.SelectedItem)
        Else
            DropDownUpstreamBlock.Enabled = False
            TextBoxUpstreamBlockOffset.Enabled = False
            TextBoxUpstreamBlockSpacing.Enabled = False
            PictureBoxUpstreamBlock.Enabled = False
            DropDownUpstreamBlockPlacement.Enabled = False
            ButtonBrowseForUpstreamBlock.Enabled = False
            PictureBoxUpstreamBlock.Image = Nothing
        End If
        FillSpacingDropDown()
        FillJustificationBlockDropdownList()
    End Sub

    ''' <summary>
    ''' Downstream counterpart of the upstream checkbox handler: the same six controls are toggled,
    ''' the preview is reloaded or cleared, and the spacing and justification lists are rebuilt on
    ''' both paths.
    ''' </summary>
    Private Sub CheckboxEnableDownstreamBlock_CheckedChanged(sender As Object, e As EventArgs) Handles CheckboxEnableDownstreamBlock.CheckedChanged
        If CheckboxEnableDownstreamBlock.Checked Then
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
        FillSpacingDropDown()
        FillJustificationBlockDropdownList()
    End Sub

    ''' <summary>
    ''' One handler serves all three browse buttons and tells them apart by the sender's Name.
    ''' Cancelling the pay-item window leaves the form untouched. On OK, the returned collection
    ''' refills the matching dropdown, and the preview is cleared first. The stored selected block
    ''' is replaced only when the window reports one, so an OK with no selection keeps the previous
    ''' block.
    ''' </summary>
    Private Sub BrowseForBlock_Event(sender As Object, e As EventArgs) Handles ButtonBrowseForDownstreamBlock.Click, ButtonBrowseForCenterBlock.Click, ButtonBrowseForUpstreamBlock.Click

        ' TryCast yields Nothing for a sender that is not a Button; the pay-item window is then
        ' created and disposed without being shown.
        Dim clickedBrowseButton As Forms.Button = TryCast(sender, Forms.Button)
        Using payItemDatabaseDialog As New PayItemDatabaseWindow
        If clickedBrowseButton IsNot Nothing Then
            Dim selectedBlockCollection As New Blocks
            Dim selectedBlockName As String = String.Empty
            Using _
            openFileDialog As New Forms.OpenFileDialog
                Try
                    ' ShowDialog blocks until the window closes; any result other than OK exits,
                    ' and the Using blocks still dispose both dialogs on that early exit.
                    If payItemDatabaseDialog.ShowDialog = Forms.DialogResult.OK Then
                        selectedBlockCollection = payItemDatabaseDialog.BlockCollection
                    Else
                        Exit Sub
                    End If
                    ' The case strings must match the designer control names exactly; a button
                    ' with any other name falls through the Select, and nothing is filled after
                    ' the dialog closes.
                    Select Case clickedBrowseButton.Name
                        'UPSTREAM BLOCK IS HANDLED
                        Case "ButtonBrowseForUpstreamBlock"
                            If payItemDatabaseDialog.SelectedBlock IsNot Nothing Then
                                UpstreamSelectedBlock = payItemDatabaseDialog.SelectedBlock
                            End If
                            PictureBoxUpstreamBlock.Image = Nothing
                            FillUpstreamBlockDropDown(selectedBlockCollection)
                        'CENTER BLOCK IS HANDLED
                        Case "ButtonBrowseForCenterBlock"
                            If payItemDatabaseDialog.SelectedBlock IsNot Nothing Then
                                CenterSelectedBlock = payItemDatabaseDialog.SelectedBlock
                            End If
                            PictureBoxCenterBlock.Image = Nothing
                            FillCenterBlockDropDown(selectedBlockCollection)
                        Case "ButtonBrowseForDownstreamBlock"
                            If payItemDatabaseDialog.SelectedBlock IsNot Nothing Then
                                DownstreamSelectedBlock = payItemDatabaseDialog.SelectedBlock
                            End If
                            PictureBoxDownStreamBlock.Image = Nothing
                            FillDownstreamBlockDropDown(selectedBlockCollection)
                    End Select
                Catch ex As System.Exception
                    ' A failure while reading the dialog result or filling a dropdown is reported
                    ' here, and the form keeps whatever had been filled before the error.
                    MessageBox.Show("An error occurred looking for blocks: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End Using
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Shared handler for the three block dropdowns. It looks the selected item up again by block
    ''' name in the matching collection and sets the tooltip to the item's display member. It then
    ''' reloads the preview icon and shows it, falling back to a stock bitmap when the block has no
    ''' preview.
    ''' </summary>
    Private Sub BlockDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownDownstreamBlock.SelectedIndexChanged, DropDownCenterBlock.SelectedIndexChanged, DropDownUpstreamBlock.SelectedIndexChanged
        ' The outer Try swallows AutoCAD runtime, Civil and all other exceptions, so a selection
        ' change never raises an error to the user.
        Try
            Dim DropDown As Forms.ComboBox = TryCast(sender, Forms.ComboBox)
            Dim noPreviewAvailableBitmap As Drawing.Bitmap = Nothing
            Try
                ' A new copy of the resource bitmap is made on each change so it can be handed to
                ' a block or disposed on its own; if loading fails the variable stays Nothing, and
                ' a block without a preview then shows no image.
                noPreviewAvailableBitmap = New Drawing.Bitmap(My.Resources.NoImageFound) 'Get stock bitmap if custom one is not there
            Catch ex As System.Exception
                'PROBLEM LOADING NOPREVIEWAVAILABLE BITMAP
            End Try
            If DropDown IsNot Nothing Then
                Dim tempBlock As Block = Nothing
                'GET THE CORRESPONDING PREVIEW AND SET THE PICTUREBOX
                Select Case DropDown.Name
                    Case "DropDownUpstreamBlock"
                        ' If SelectedItem is Nothing, reading BlockName throws; this case's own
                        ' Try swallows that, and the picture box keeps its previous image.
                        Try
                            'Need to do a complete refresh everytime, b/c user can change the name of the block in PI for PW works
                            tempBlock = UpstreamBlockCollection.GetBlockByBlockName(CType(DropDownUpstreamBlock.SelectedItem, Block).BlockName)
                            ToolTipUpStreamBlock.SetToolTip(DropDownUpstreamBlock, CType(DropDownUpstreamBlock.SelectedItem, Block).BlockDisplayMember)
                            tempBlock.GetBlockPreviewIcon() 'pull the preview bitmap from WBLOCK so it always refreshes
                            ' A block with no preview is given the stock copy, which then belongs
                            ' to that block and is kept by the disposal check below.
                            If tempBlock.BlockPreviewIcon Is Nothing Then
                                tempBlock.BlockPreviewIcon = noPreviewAvailableBitmap
                            End If
                            PictureBoxUpstreamBlock.Image = tempBlock.BlockPreviewIcon
                        Catch ex As System.Exception
                            'PROBLEM Loading UPSTREAM IMAGE
                        End Try
                    Case "DropDownCenterBlock"
                        ' Same lookup, tooltip and preview steps as the upstream case, applied to
                        ' the center dropdown, collection and picture box.
                        Try
                            'Need to do a complete refresh everytime, b/c user can change the name of the block in PI for PW works
                            tempBlock = CenterBlockCollection.GetBlockByBlockName(CType(DropDownCenterBlock.SelectedItem, Block).BlockName)
                            ToolTipCenterBlock.SetToolTip(DropDownCenterBlock, CType(DropDownCenterBlock.SelectedItem, Block).BlockDisplayMember)
                            tempBlock.GetBlockPreviewIcon() 'pull the preview bitmap from WBLOCK so it always refreshes
                            If tempBlock.BlockPreviewIcon Is Nothing Then
                                tempBlock.BlockPreviewIcon = noPreviewAvailableBitmap
                            End If
                            PictureBoxCenterBlock.Image = tempBlock.BlockPreviewIcon
                        Catch ex As System.Exception
                            'PROBLEM Loading CENTER IMAGE
                        End Try
                    Case "DropDownDownstreamBlock"
                        ' Same lookup, tooltip and preview steps as the upstream case, applied to
                        ' the downstream dropdown, collection and picture box.
                        Try
                            'Need to do a complete refresh everytime, b/c user can change the name of the block in PI for PW works
                            tempBlock = DownstreamBlockCollection.GetBlockByBlockName(CType(DropDownDownstreamBlock.SelectedItem, Block).BlockName)
                            ToolTipDownStreamBlock.SetToolTip(DropDownDownstreamBlock, CType(DropDownDownstreamBlock.SelectedItem, Block).BlockDisplayMember)
                            tempBlock.GetBlockPreviewIcon() 'pull the preview bitmap from WBLOCK so it always refreshes
                            If tempBlock.BlockPreviewIcon Is Nothing Then
                                tempBlock.BlockPreviewIcon = noPreviewAvailableBitmap
                            End If
                            PictureBoxDownStreamBlock.Image = tempBlock.BlockPreviewIcon
                        Catch ex As System.Exception
                            'PROBLEM Loading DOWNSTREAM IMAGE
                        End Try
                End Select
                ' The stock copy is disposed only when no block took it. For example, a found
                ' block that has its own icon holds a different reference, so the copy is
                ' disposed; a block that had no icon now holds the copy, so it is kept. If no
                ' block was found at all, the copy is disposed.
                If noPreviewAvailableBitmap IsNot Nothing AndAlso (tempBlock Is Nothing OrElse tempBlock.BlockPreviewIcon IsNot noPreviewAvailableBitmap) Then
                    noPreviewAvailableBitmap.Dispose()
                End If
            End If

        Catch ex As Autodesk.Civil.CivilException
        Catch ex As Exception
        Catch ex As System.Exception
        End Try
    End Sub

#End Region

#Region "Event to get begin point and end point of selected entity"

    ''' <summary>
    ''' Hides the form while the user picks one entity, then keeps it as CurveEntity and highlights
    ''' it. It fills the begin and end boxes with stations for an alignment or coordinates for other
    ''' curves, and refreshes the associated alignment list. The form is shown again on every path.
    ''' </summary>
    Private Sub ButtonSelectEntity_Click(sender As Object, e As EventArgs) Handles ButtonSelectEntity.Click
        Dim doc As Document = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Try
            'Initialize so that form can display without entity selected
            LabelEntitySelected.Text = ""
            CleanUpDoc()
            Using _
                docloc As DocumentLock = doc.LockDocument
                Using _
                    trans As Transaction = db.TransactionManager.StartTransaction
                    ' Hiding the form frees the drawing for the pick; the Finally block shows it
                    ' again whether the pick succeeds, fails or throws.
                    Me.Hide()
                    CurveEntity = Nothing

                    Dim selectedEntity As SelectedEntity = GetEntity(doc, trans, "Select an object")
                    CurveEntity = selectedEntity.SelectedObject


                    If _
                    CurveEntity IsNot Nothing Then
                        ' TryCast gives Nothing for any curve that is not a Civil alignment, which
                        ' selects the coordinate display further down.
                        selAlignment = TryCast(CurveEntity, Alignment)
                        ' The entity id is recorded in ExternalCollection only when the selection
                        ' result's Remove flag is set.
                        If selectedEntity.Remove Then
                            ExternalCollection.Add(CurveEntity.Id)
                        End If
                        ed.WriteMessage("" & vbCrLf & "Selected " & selectedEntity.Message & "" & vbCrLf)
                        ' The highlight stays on after the form reappears; in this handler it is
                        ' removed only in the error path.
                        CurveEntity.Highlight()

                        LabelEntitySelected.Text = selectedEntity.Message
                        If Not selAlignment Is Nothing Then
                            ' In "00+00.00" the plus is a literal placed after the last two whole
                            ' digits. For example, 1234.5 shows as "12+34.50", 12345.67 as
                            ' "123+45.67", and 50 as "00+50.00".
                            TextBoxBeginPoint.Text = String.Format("{0}", selAlignment.StartingStation.ToString("00+00.00"))
                            ' Tag holds the alignment's start point rather than the station text,
                            ' so code that reads the Tag gets a position whichever display is
                            ' used.
                            TextBoxBeginPoint.Tag = selAlignment.StartPoint
                            TextBoxEndPoint.Text = String.Format("{0}", selAlignment.EndingStation.ToString("00+00.00"))
                            TextBoxEndPoint.Tag = selAlignment.EndPoint
                        Else
                            ' Other curves show coordinates rounded to at most two decimals, for
                            ' example 12.345 as "12.35" and 10 as "10".
                            TextBoxBeginPoint.Text = String.Format("({0}, {1}, {2})", CurveEntity.StartPoint.X.ToString("0.##"),
                                                                   CurveEntity.StartPoint.Y.ToString("0.##"),
                                                                   CurveEntity.StartPoint.Z.ToString("0.##"))
                            TextBoxBeginPoint.Tag = CurveEntity.StartPoint
                            TextBoxEndPoint.Text = String.Format("({0}, {1}, {2})", CurveEntity.EndPoint.X.ToString("0.##"),
                                                                 CurveEntity.EndPoint.Y.ToString("0.##"),
                                                                 CurveEntity.EndPoint.Z.ToString("0.##"))
                            TextBoxEndPoint.Tag = CurveEntity.EndPoint
                        End If
                    Else
                        ed.WriteMessage("" & vbCrLf & "No entity selected, or selected entity could not be processed." & vbCrLf)
                    End If
                    ' The transaction is committed on both branches, including when nothing was
                    ' selected.
                    trans.Commit()
                End Using
            End Using
            ' The associated alignment list is refilled only after the lock and transaction are
            ' released, and only when no exception occurred.
            FillAssociatedAlignmentDropDownList()


        Catch ex As System.Exception
            ' On failure the entity is unhighlighted so the drawing is not left marked; the
            ' Finally block then shows the form.
            MessageBox.Show(String.Format("Problem selecting element: " & vbCrLf & vbCrLf & ex.Message), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If CurveEntity IsNot Nothing Then
                CurveEntity.Unhighlight()
            End If
        Finally
            Me.Show()
        End Try
    End Sub

#End Region

#Region "Event to select Block insert point"

    ''' <summary>
    ''' Prompts for a point and snaps it to the closest spot on CurveEntity, then writes it to the
    ''' begin box as a station for alignments or as rounded coordinates otherwise. Without a
    ''' previously selected entity the handler only hides and reshows the form.
    ''' </summary>
    Private Sub ButtonSelectBeginPoint_Click(sender As Object, e As EventArgs) _
        Handles ButtonSelectBeginPoint.Click
        Dim doc As Document = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = ed.Document.Database


        ' The three catches show the same message for AutoCAD runtime exceptions (the aliased
        ' Exception), Civil exceptions and any other exception.
        Try
            Me.Hide()
            Using _
                docloc As DocumentLock = doc.LockDocument
                Using _
                    trans As Transaction = db.TransactionManager.StartTransaction
                    If CurveEntity IsNot Nothing Then
                        ' The point monitor is attached only for this prompt; the Finally block
                        ' removes it on every path.
                        AddHandler ed.PointMonitor, AddressOf SelectPointOnCurve_PointMonitor
                        Dim _
                            prPoint As New PromptPointOptions("")
                        prPoint.Message = vbCrLf & "Select a point: "


                        Dim prPointResult As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point: ")
                        ' Passing False means the curve is not extended, so a pick beyond either
                        ' end snaps to that end point.
                        pointOnCurve = CurveEntity.GetClosestPointTo(prPointResult.Value, False)
                        ed.WriteMessage(vbCrLf)

                        ' A cancelled or invalid prompt returns early, so the text box and its Tag
                        ' keep their earlier values; Finally still detaches the monitor and shows
                        ' the form.
                        If prPointResult.Status <> PromptStatus.OK Then
                            Return
                        End If
                        If Not selAlignment Is Nothing Then
                            ' Station is the distance along the alignment plus StartingStation.
                            ' For example, a start station of 1000 and a pick 234.5 along gives
                            ' 1234.5, shown as "12+34.50". Tag keeps the picked point itself.
                            TextBoxBeginPoint.Text = String.Format("{0}",
                                                                   (selAlignment.GetDistAtPoint(pointOnCurve) _
                                                                    + selAlignment.StartingStation).ToString(
                                                                       "00+00.00"))
                            ' Tag stores the snapped point, not the station, so later code gets a
                            ' drawing position.
                            TextBoxBeginPoint.Tag = pointOnCurve
                        Else
                            ' The command line shows full-precision coordinates, while the text
                            ' box shows them rounded to at most two decimals.
                            ed.WriteMessage(String.Format(vbCrLf & "Selected Point: ({0}, {1}, {2}){3}",
                                                          pointOnCurve.X, pointOnCurve.Y, pointOnCurve.Z, vbCrLf))
                            TextBoxBeginPoint.Text = String.Format("({0}, {1}, {2})", pointOnCurve.X.ToString("0.##"),
                                                                   pointOnCurve.Y.ToString("0.##"),
                                                                   pointOnCurve.Z.ToString("0.##"))
                            TextBoxBeginPoint.Tag = pointOnCurve
                        End If
                    End If
                    ' A graphics flush is queued before the commit so the display is updated when
                    ' the transaction ends.
                    trans.TransactionManager.QueueForGraphicsFlush()
                    trans.Commit()
                End Using
            End Using

        Catch _ex As Exception
            MessageBox.Show("Could not select begin point: " & _ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch _ex As Autodesk.Civil.CivilException
            MessageBox.Show("Could not select begin point: " & _ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As System.Exception
            MessageBox.Show("Could not select begin point: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            RemoveHandler ed.PointMonitor, AddressOf SelectPointOnCurve_PointMonitor
            Me.Show()
        End Try
    End Sub

    ''' <summary>
    ''' End-point counterpart of the begin handler: it uses the same snapping, station and
    ''' coordinate rules, but writes to TextBoxEndPoint and its Tag.
    ''' </summary>
    Private Sub ButtonSelectEndPoint_Click(sender As Object, e As EventArgs) Handles ButtonSelectEndPoint.Click
        Dim doc As Document = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = ed.Document.Database


        ' As in the begin handler, each failure is reported and the form is reshown, with the
        ' monitor removed in Finally.
        Try
            Me.Hide()
            Using _
                docloc As DocumentLock = doc.LockDocument
                Using _
                    trans As Transaction = db.TransactionManager.StartTransaction
                    If CurveEntity IsNot Nothing Then
                        AddHandler ed.PointMonitor, AddressOf SelectPointOnCurve_PointMonitor

                        Dim prPointResult As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point: ")
                        ' The closest point is found without extending the curve, so a pick past
                        ' the end lands on the curve's end point.
                        pointOnCurve = CurveEntity.GetClosestPointTo(prPointResult.Value, False)

                        If prPointResult.Status <> PromptStatus.OK Then
                            Return
                        End If
                        If Not selAlignment Is Nothing Then
                            ' With a starting station of 0 and a pick 500.256 along the alignment,
                            ' the station is 500.256, shown as "05+00.26" because the format pads
                            ' the whole part to four digits.
                            TextBoxEndPoint.Text = String.Format("{0}",
                                                                 (selAlignment.GetDistAtPoint(pointOnCurve) +
                                                                 selAlignment.StartingStation).ToString(
                                                                    "00+00.00"))
                            TextBoxEndPoint.Tag = pointOnCurve
                        Else
                            ' The full-precision point is echoed to the command line; the text box
                            ' gets the same point rounded to two decimals.
                            ed.WriteMessage(String.Format(vbCrLf & "Point: ({0}, {1}, {2}){3}", pointOnCurve.X,
                                                          pointOnCurve.Y, pointOnCurve.Z, vbCrLf))
                            TextBoxEndPoint.Text = String.Format("({0}, {1}, {2})", pointOnCurve.X.ToString("0.##"),
                                                                 pointOnCurve.Y.ToString("0.##"),
                                                                 pointOnCurve.Z.ToString("0.##"))
                            TextBoxEndPoint.Tag = pointOnCurve
                        End If
                    End If
                    ' A graphics flush is queued and the transaction committed, even when no
                    ' entity had been selected.
                    trans.TransactionManager.QueueForGraphicsFlush()
                    trans.Commit()
                End Using
            End Using

        Catch _ex As Exception
            MessageBox.Show("Could not select end point: " & _ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch _ex As Autodesk.Civil.CivilException
            MessageBox.Show("Could not select end point: " & _ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As System.Exception
            MessageBox.Show("Could not select end point: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The monitor is detached and the form shown on every exit path, including the early
            ' Return after a cancelled prompt.
            RemoveHandler ed.PointMonitor, AddressOf SelectPointOnCurve_PointMonitor
            Me.Show()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' "relative" and "perpendicular", compared case-insensitively, disable the angle box; any
    ''' other orientation enables it.
    ''' </summary>
    Private Sub DropDownAngleOrientation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _
        DropDownAngleOrientation.SelectedIndexChanged


        If Me.DropDownAngleOrientation.SelectedItem.ToString.ToLower = "relative" _
            Or Me.DropDownAngleOrientation.SelectedItem.ToString.ToLower = "perpendicular" Then
            Me.TextBoxAngle.Enabled = False
        Else
            Me.TextBoxAngle.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' Guard against re-enabling: when the angle box becomes enabled while the orientation dropdown
    ''' is enabled and set to relative or perpendicular, it is switched off again. That second
    ''' change fires this handler once more, but the box is now disabled, so the Enabled check stops
    ''' the repeat.
    ''' </summary>
    Private Sub TextBoxAngle_EnabledChanged(sender As Object, e As EventArgs) Handles TextBoxAngle.EnabledChanged
        If Me.DropDownAngleOrientation.Enabled Then
            If (Me.DropDownAngleOrientation.SelectedItem.ToString.ToLower = "relative" _
                Or Me.DropDownAngleOrientation.SelectedItem.ToString.ToLower = "perpendicular") AndAlso Me.TextBoxAngle.Enabled Then
                Me.TextBoxAngle.Enabled = False
            End If
        End If
    End Sub
End Class
