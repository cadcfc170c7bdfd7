' Toolbar and menu handlers for the entity manager palette. The category view items show or hide
' the category panel and set the split orientation. Most action buttons do no drawing work
' themselves: they queue a command string with SendStringToExecute, and a matching shared
' *_Command method then runs in command context. Those methods pick entities through
' GetPeltelinEntities with a selection filter, read or write their XData, and refresh the
' properties list on frmMain. They share state such as SelectedPayitem,
' ShowSelectedPayitemsWarningFlag, isDummyHatchCommand and CurrentObjectID. Option Compare Text
' makes the string equality tests and Select Case branches here case-insensitive.
Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' This runs every time the View menu opens, so the horizontal option always matches the
    ''' current category state and cannot be used while the category panel is hidden.
    ''' </summary>
    Private Sub ToolStripDropDownButtonView_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripDropDownButtonView.DropDownOpening
        'disables/enables the horizontal toolstrip if categories are hidden/shown
        HorizontalViewToolStripMenuItem.Enabled = ShowCategoriesToolStripMenuItem.Checked
    End Sub

    ''' <summary>
    ''' Show and Hide share this handler and act as a radio pair: both are unchecked first, then
    ''' only the clicked one is checked again.
    ''' </summary>
    Sub ToolStripMenuItemsCategories_ButtonClick(sender As Object, e As EventArgs) Handles ShowCategoriesToolStripMenuItem.Click, HideCategoriesToolStripMenuItem.Click

        Dim CategoryCollapsed = True
        Dim tsb As ToolStripMenuItem = sender

        'Uncheck all other tool strip items
        ShowCategoriesToolStripMenuItem.Checked = False
        HideCategoriesToolStripMenuItem.Checked = False

        ' The branch is chosen by the sender's Name, so renaming either menu item in the designer
        ' would stop its case from matching.
        Select Case tsb.Name
            Case ShowCategoriesToolStripMenuItem.Name
                ShowCategoriesToolStripMenuItem.Checked = True
                ' CategoryCollapsed is True for Show, so the last line sets Panel1Collapsed to
                ' False and the category panel becomes visible; Hide gives the opposite.
                CategoryCollapsed = True

            Case HideCategoriesToolStripMenuItem.Name
                HideCategoriesToolStripMenuItem.Checked = True
                CategoryCollapsed = False
                ' Hiding categories also turns off drawing with checked pay items, so that mode
                ' cannot stay on while the panel is hidden.
                Me.CheckBoxDrawWithCheckedPayItems.Checked = False
        End Select

        Me.SplitContainerMainPayitemCategoriesAndListView.Panel1Collapsed = Not CategoryCollapsed

    End Sub

    Private Sub HorizontalViewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HorizontalViewToolStripMenuItem.Click

        ' This reads the item's Checked state as it stands when the click is handled.
        If HorizontalViewToolStripMenuItem.Checked Then

            SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Horizontal
        Else
            SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Vertical
        End If

    End Sub


    Sub ToolStripButtonReplacePayitems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonReplacePayitems.Click
        ' The warning flag is set before the command is queued so the command sees it when it
        ' runs; the trailing space in the command string ends input as Enter would.
        ShowSelectedPayitemsWarningFlag = True
        SendStringToExecute("PELTELIN_EMX_ReplacesPayitems ", True, False, False)

    End Sub

    ''' <summary>
    ''' Entry point that runs the shared assign routine in replace mode.
    ''' </summary>
    Public Shared Sub ReplacesPayitems_Command()
        AssignsPayitems_Command(True)
    End Sub

    Sub ToolStripButtonAppendsPayitems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonAppendsPayitems.Click
        ShowSelectedPayitemsWarningFlag = True
        SendStringToExecute("PELTELIN_EMX_AppendsPayitems ", True, False, False)

    End Sub
    Public Shared Sub AppendsPayitems_Command()
        AssignsPayitems_Command(False)
    End Sub

    ''' <summary>
    ''' The guard passes when a pay item is selected or the draw-with-checked-pay-items box is
    ''' ticked; only when both are missing does it beep and stop. Errors are logged, not shown.
    ''' </summary>
    Public Shared Sub AssignsPayitems_Command(Optional Replace As Boolean = False)
        Try
            If SelectedPayitem Is Nothing And Not frmMain.CheckBoxDrawWithCheckedPayItems.Checked Then
                Beep()
                ed_WriteMessage("No pay item selected to assign.")
                Exit Sub
            End If

            Dim SelectedEntities() As ObjectId
            ' Replace uses the acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa
            ' filter. Append uses acTypValArraySelectionFilter.
            If Replace Then
                SelectedEntities = GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, False)
            Else
                SelectedEntities = GetPeltelinEntities(acTypValArraySelectionFilter, False)
            End If

            ' An empty or cancelled selection also clears the properties list, so it never shows
            ' details left over from an earlier pick.
            If SelectedEntities Is Nothing Then
                frmMain.ListViewProperties.Items.Clear()
                ed_WriteMessage("No eligible entities selected.")
                Exit Sub
            End If

            ProcessPayItems(doc, SelectedEntities, Replace)

            ' Refreshes the properties list after the data is written, so it shows the new pay
            ' item assignment.
            frmMain.RefreshProperties(Nothing, True)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' This button queues the remove-all command, which has no selected-pay-item guard;
    ''' RemovePayitems_Command is not reached from this handler.
    ''' </summary>
    Private Sub ToolStripButtonRemovesPayitems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRemovesPayitems.Click


        SendStringToExecute("PELTELIN_EMX_RemovesAllPayitemData ", True, False, False)

    End Sub


    ''' <summary>
    ''' Like RemovesAllPayitemData_Command, but it requires a selected pay item and removes data
    ''' through RemovePayItemData rather than RemoveXData. One message is written per entity, so a
    ''' mixed selection reports each success or failure separately.
    ''' </summary>
    Public Shared Sub RemovePayitems_Command()

        Try
            If SelectedPayitem Is Nothing Then
                Beep()
                ed_WriteMessage("No pay item selected for removing data.")
                Exit Sub
            End If

            Dim ids() = GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, False)

            If ids Is Nothing Then
                frmMain.ListViewProperties.Items.Clear()
                ed_WriteMessage("No eligible entities selected.")
                Exit Sub
            End If

            For Each ObjectId As ObjectId In ids

                ' The three XData application names whose data is removed from each entity.
                Dim XDataIds = {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                If RemovePayItemData(ObjectId, doc, XDataIds) Then
                    ed_WriteMessage("Pay item removed from entity.")
                Else
                    ed_WriteMessage("Failed to remove pay item from entity.")
                End If

            Next
            frmMain.RefreshProperties(Nothing, True)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Removes the three XData records from every selected entity that matches the pay item filter,
    ''' without needing a pay item to be chosen first.
    ''' </summary>
    Public Shared Sub RemovesAllPayitemData_Command()
        Try

            Dim SelectedEntities() = GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, False)

            If SelectedEntities Is Nothing Then
                frmMain.ListViewProperties.Items.Clear()
                ed_WriteMessage("No eligible entities selected.")
                Exit Sub
            End If

            For Each ObjectId As ObjectId In SelectedEntities

                Dim XDataIds = {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                If RemoveXData(ObjectId, doc, XDataIds) Then
                    ed_WriteMessage("Pay item data removed from entity.")
                Else
                    ed_WriteMessage("Failed to remove pay item data from entity.")
                End If

            Next
            frmMain.RefreshProperties(Nothing, True)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    Private Sub ToolStripButtonFillRegion1_Click(sender As Object, e As EventArgs) Handles ToolStripButtonFillRegion1.Click

        ShowSelectedPayitemsWarningFlag = True
        ' As with the assign buttons, the warning flag is set before the queued command runs.
        SendStringToExecute("PELTELIN_EMX_FILL_REGION ", True, False, False)

    End Sub

    Public Shared Sub FillRegion_Command()
        ' isDummyHatchCommand acts as a one-shot skip: when it is set, this call only clears it
        ' and starts no hatch, so the next call behaves normally.
        If isDummyHatchCommand Then
            isDummyHatchCommand = False
        Else
            If SelectedPayitem Is Nothing And Not frmMain.CheckBoxDrawWithCheckedPayItems.Checked Then
                Beep()
                ed_WriteMessage("No pay item selected to assign.")
                Exit Sub
            End If
            ' The influence flag is turned on before the hatch command is sent. The leading
            ' underscore in "_hatch" selects the global, non-localized AutoCAD command name.
            UnderEMXInfluence(True)
            SendDrawCommand("_hatch ", "AcDbHatch")
        End If
    End Sub
    Private Sub ToolStripButtonEditPayItems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonEditPayItems.Click


        SendStringToExecute("PELTELIN_EMX_EditEntityData ", True, False, False)

    End Sub


    ''' <summary>
    ''' Edit reuses the identify routine in edit mode, which opens the editor for the first selected
    ''' entity only.
    ''' </summary>
    Public Shared Sub EditEntityData_Command()
        IdentifyEntity_Command(True)
    End Sub

    Private Sub ToolStripButtonMatchProp_Click(sender As Object, e As EventArgs) Handles ToolStripButtonMatchProp.Click

        SendStringToExecute("PELTELIN_EMX_MatchProperties ", True, False, False)

    End Sub

    ''' <summary>
    ''' Takes the XData of one source entity, makes its layer current, then writes the same XData to
    ''' every target entity and moves each target to the current layer. If the source has no XData,
    ''' nothing is copied.
    ''' </summary>
    Public Shared Sub MatchProperties_Command()

        Try

            Dim resultBuffer As ResultBuffer = Nothing

            Dim idCol = IdentifyEntity()
            If idCol Is Nothing Then Exit Sub
            Dim id As ObjectId = idCol(0)

            ' Compares against the default ObjectId, so a null id stops the command before any
            ' transaction is opened.
            If id = Nothing Then
                Exit Sub
            End If
            ' An open-close transaction is enough here because the source is only read.
            Using tas As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim dbo = tas.GetObject(id, OpenMode.ForRead)

                    resultBuffer = dbo.XData
                    If resultBuffer Is Nothing Then
                        Beep()
                        ed_WriteMessage("No pay item data.")
                        Exit Sub
                    End If
                    Dim ea = New EntityAttributes(True)
                    ' The XData is parsed into an EntityAttributes object so its Layer value can
                    ' be read.
                    ea = ea.LoadAttributesFromXData(resultBuffer, "")

                    ' A blank layer is skipped. isCurrentPayItemLayername changes only when
                    ' SetLayerCurrent reports success.
                    If Trim(ea.Layer) <> "" Then
                        If SetLayerCurrent(ea.Layer, True) Then
                            isCurrentPayItemLayername = ea.Layer
                        End If
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Exit Sub
                Catch ex As System.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Exit Sub
                Finally
                    ' Finally still runs when Exit Sub leaves the Try block, so the transaction is
                    ' committed on the no-data and error paths too.
                    tas.Commit()
                End Try
            End Using

            ' Targets use the general filter, so they need not already carry pay item data.
            idCol = IdentifyEntity(True)

            If idCol IsNot Nothing Then
                For Each id In idCol
                    CopyResultBufferToXData(resultBuffer, id, doc)
                    ' If the layer step above succeeded, the current layer is the source's pay
                    ' item layer; otherwise each target moves to whatever layer was already
                    ' current.
                    MoveEntitiesToCurrentLayer(id)
                Next
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    Private Sub ToolStripSplitButtonLabelEntity_ButtonClick(sender As Object, e As EventArgs) Handles ToolStripSplitButtonLabelEntity.ButtonClick

        ProcessLabelEntity()

    End Sub

    ''' <summary>
    ''' Returns the ids the user picked, or Nothing when none are eligible. target chooses the
    ''' filter, the prompt, the second GetPeltelinEntities argument and whether the message is
    ''' singular or plural.
    ''' </summary>
    Public Shared Function IdentifyEntity(Optional target As Boolean = False) As ObjectId()

        Dim ids() As ObjectId
        If target Then
            ids = GetPeltelinEntities(acTypValArraySelectionFilter, False, "Select Target Entities:")
        Else
            ids = GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, True, "Select Source Entity:")
        End If

        If ids Is Nothing Then

            If target Then
                ed_WriteMessage("No eligible entities selected.")
            Else
                ed_WriteMessage("No eligible entity selected.")
            End If

            Return Nothing
        End If

        Return ids

    End Function
    ''' <summary>
    ''' Highlights each picked entity in turn and records it through getEntityId. In edit mode, or
    ''' while an edit form is open, only the first entity is edited and the loop ends. Otherwise a
    ''' multi-entity pick waits for Enter between entities: for three entities, pressing Enter three
    ''' times steps through all of them. Any other key unhighlights and stops. A single entity stays
    ''' highlighted.
    ''' </summary>
    Public Shared Sub IdentifyEntity_Command(Optional Edit As Boolean = False)

        Dim ids = GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, False)
        If ids Is Nothing Then
            frmMain.ListViewProperties.Items.Clear()
            ed_WriteMessage("No eligible entities selected.")
            Exit Sub
        End If

        For Each ObjectId As ObjectId In ids

            HighLight(ObjectId)
            getEntityId(ObjectId, True)

            If Edit OrElse (frmEditEntity IsNot Nothing AndAlso Not frmEditEntity.IsDisposed) Then

                If ids.Count > 1 Then
                    ed_WriteMessage("Only the first entity can be selected for edit.")
                End If
                EditEntity(ObjectId, "")
                Exit Sub
            Else

                If ids.Count > 1 Then
                    If Not GetAnyInput("Enter to continue: ") Then
                        ' Unhighlight if ESC or any input other than Enter key is pressed:
                        Unhighlight()
                        Exit Sub
                    Else
                        Unhighlight()
                    End If
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' text must be a hexadecimal handle: "1A3F" converts to 6719 before the handle is built. Text
    ''' that is not hexadecimal throws and is logged. A handle that is not in the drawing gives the
    ''' user message below instead of a log entry.
    ''' </summary>
    Public Shared Sub IndentifyAreaFromText(ByVal text As String)


        Try
            Using tas As Transaction = doc.TransactionManager.StartTransaction()

                Try

                    ' Convert the hexadecimal string to a long integer:
                    Dim longNumber As Long = Convert.ToInt64(text, 16)
                    Dim handleObject = New Handle(longNumber) ' Convert handle hexadecimal to object.

                    ' createIfNotFound is False, so an unknown handle raises an error instead of
                    ' creating an id.
                    Dim id As ObjectId = db.GetObjectId(False, handleObject, 0)
                    HighLight(id)

                    ' Save this as the current object ID for later use, like zoom in command:
                    CurrentObjectID = id

                    doc.Editor.UpdateScreen()
                    frmMain.RefreshProperties(Nothing, True)
                    frmMain.DisplayObjectExtents(id, 2)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    If ex.ErrorStatus = Autodesk.AutoCAD.Runtime.ErrorStatus.UnknownHandle Then
                        ed_WriteMessage("Invalid ID, area could not be found.  ")
                    Else
                        Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End If
                Catch ex As System.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try
                ' This sits outside the inner Try, so the transaction is committed even after a
                ' conversion or lookup error.
                tas.Commit()

            End Using


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a handle written at the end of the first paragraph of an MText or multileader label,
    ''' then highlights that entity until the user presses a key. Only the first selected label is
    ''' read.
    ''' </summary>
    Public Shared Sub IndentifyAreaFromLabel_Command()


        Try
            Dim id As ObjectId

            Dim ids() = GetPeltelinEntities(acTypValArraySelectionFilter_MTEXT_MLEADER, True)

            If ids Is Nothing Then
                ed_WriteMessage("No eligible entities selected.")
                Exit Sub
            End If


            Using tas As Transaction = doc.TransactionManager.StartTransaction()

                Try
                    Dim text = ""
                    ' DxfName picks how the text is reached. For a multileader it is read from its
                    ' embedded MText. Any other class jumps to ExitSub, so the transaction is
                    ' still committed.
                    Select Case ids(0).ObjectClass.DxfName
                        Case "MTEXT"
                            Dim MText As MText = tas.GetObject(ids(0), OpenMode.ForRead)
                            text = MText.Contents
                        Case "MULTILEADER"
                            Dim mleader As MLeader = tas.GetObject(ids(0), OpenMode.ForRead)
                            text = mleader.MText.Contents
                        Case Else
                            ed_WriteMessage("No eligible entities selected.")
                            GoTo ExitSub
                    End Select


#Disable Warning BC42023 ' The backslash character in the string is treated literally and does not result in a special character. Consider using the relevant \ constant, vbCr and vbLf intrinsic constants, or a double backslash.
                    ' \P is the MText paragraph break code, so this keeps only the first line of
                    ' the label.
                    Dim paragraphs As String() = Split(text, "\P")
#Enable Warning BC42023 ' The backslash character in the string is treated literally and does not result in a special character. Consider using the relevant \ constant, vbCr and vbLf intrinsic constants, or a double backslash.
                    ' An empty first paragraph leaves the Try early; the commit at ExitSub still
                    ' runs.
                    If paragraphs(0) = "" Then
                        Exit Try
                    End If

                    ' InStrRev returns a 1-based position, and Substring takes a 0-based start, so
                    ' the space itself is skipped. "AREA 1A3F" gives position 5 and the text
                    ' "1A3F". With no space, the position is 0 and the whole paragraph is used.
                    Dim index As Integer = InStrRev(paragraphs(0), " ")
                    Dim text_part_of_string As String = paragraphs(0).Substring(index)
                    ' Convert the hexadecimal string to a long integer:
                    Dim longNumber As Long = Convert.ToInt64(text_part_of_string, 16)
                    Dim _handle = New Handle(longNumber) ' Convert handle hexadecimal to object.

                    id = db.GetObjectId(False, _handle, 0)
                    HighLight(id)

                    ' Save this as the current object ID for later use, like zoom in command:
                    CurrentObjectID = id

                    doc.Editor.UpdateScreen()
                    frmMain.RefreshProperties(Nothing, True)
                    ' Unlike the text version, this waits for input and then unhighlights, instead
                    ' of zooming to the object's extents.
                    GetAnyInput("Enter to continue: ")
                    Unhighlight()


                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try
ExitSub:
                tas.Commit()

            End Using


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
