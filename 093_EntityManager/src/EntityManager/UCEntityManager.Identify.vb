' Option Compare Text makes every string "=" comparison and every string Select Case in this file
' ignore case, including the handle match and the DXF name tests. This part of the editor control
' holds the AutoCAD commands that find, highlight and delete entities through hexadecimal handles.
' Those handles are typed in directly or read from the last word of a label's first paragraph,
' then resolved with db.GetObjectId. A found object is highlighted, stored in CurrentObjectID and
' shown through frmMain.RefreshProperties. The delete command removes labels and their hatches in
' both directions. Toolstrip handlers queue these commands by name, set DrawableDisplayState,
' switch the sDisplay overrule and copy menu check states into My.Settings.
Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Reflection
Imports Autodesk.AutoCAD.Runtime

Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Runs on a selection filtered by
    ''' acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa. A Nothing result clears
    ''' the property list. Each entity is highlighted and passed to getEntityId in turn. When Edit
    ''' is True or frmEditEntity is open, only the first entity goes to EditEntity. With several
    ''' entities the user confirms each one, and cancelling stops the loop. A single entity is never
    ''' unhighlighted here.
    ''' </summary>
    Public Shared Sub IdentifyEntity_Command(Optional ByVal Edit As Boolean = False)
        Dim collIds() As ObjectId = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, False)
        If collIds Is Nothing Then
            frmMain.ListViewProperties.Items.Clear()
            ed_WriteMessage("No eligible entities selected.")
            Return
        End If
        For Each acId As ObjectId In collIds
            HighLight(acId)
            Call getEntityId(acId, True)
            ' The edit form being open switches on edit mode even when Edit is False, so the open
            ' form always follows the newest pick.
            If Edit OrElse (frmEditEntity IsNot Nothing AndAlso Not frmEditEntity.IsDisposed) Then
                If collIds.Count > 1 Then ed_WriteMessage("Only the first entity can be selected for edit.")
                EditEntity(acId, "")
                Exit For
            End If
            If collIds.Count > 1 Then
                ' A False result from GetAnyInput, such as Esc, clears the highlight and skips the
                ' remaining entities. Any other input clears it and moves on.
                If Not GetAnyInput("Enter to continue: ") Then
                    Unhighlight()
                    Exit For
                End If
                Unhighlight()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves a typed handle without a selection. For example, "1F4" parses to 500, becomes a
    ''' Handle and is looked up in db. Text that is not hex throws a System.Exception, which is only
    ''' logged. An unknown handle shows a message instead. The transaction is committed even after
    ''' an error, and nothing is opened through it.
    ''' </summary>
    Public Shared Sub IndentifyAreaFromText(ByVal text As String)
        Try
            Using acTrans As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    Dim iID As Long = Convert.ToInt64(text, 16)
                    Dim hID As New Handle(iID)
                    ' Passing False for createIfNotFound makes a missing handle throw
                    ' ErrorStatus.UnknownHandle instead of creating an id. The catch at 52 turns
                    ' that into a user message.
                    Dim acObjId As ObjectId = db.GetObjectId(False, hID, 0)
                    HighLight(acObjId)
                    CurrentObjectID = acObjId
                    frmMain.RefreshProperties(Nothing, True)
                    frmMain.DisplayObjectExtents(acObjId, 2)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Only the unknown-handle case is reported on the command line. Every other
                    ' AutoCAD error goes to the log.
                    If ex.ErrorStatus = ErrorStatus.UnknownHandle Then
                        ed_WriteMessage("Invalid ID, area could not be found.  ")
                    Else
                        Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End If
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try
                acTrans.Commit()
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only the first selected MText or MultiLeader is read, even when more are picked. The label's
    ''' first paragraph must end with a space followed by the hex handle of the area. That area is
    ''' highlighted and loaded into the properties view until the user presses a key.
    ''' </summary>
    Public Shared Sub IndentifyAreaFromLabel_Command()
        Try
            Dim iDs() As ObjectId = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter_MTEXT_MLEADER, True)
            If iDs Is Nothing Then
                ed_WriteMessage("No eligible entities selected.")
                Return
            End If
            Using acTrans As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    Dim acText As String = ""
                    ' The DXF name picks the type to open, so the implicit casts at 81 and 84
                    ' always receive a matching object.
                    Select Case iDs(0).ObjectClass.DxfName
                        Case "MTEXT"
                            Dim acMtext As MText = acTrans.GetObject(iDs(0), OpenMode.ForRead)
                            acText = acMtext.Contents
                        Case "MULTILEADER"
                            Dim acMLeader As MLeader = acTrans.GetObject(iDs(0), OpenMode.ForRead)
                            acText = acMLeader.MText.Contents
                        Case Else
                            ed_WriteMessage("No eligible entities selected.")
                            ' Exit Try jumps past End Try straight to the Commit, so nothing else
                            ' runs for an unexpected type.
                            Exit Try
                    End Select
                    ' "\P" is the MText paragraph-break code. For "AREA 12 1F4\Pmore", the first
                    ' paragraph is "AREA 12 1F4".
                    Dim peltelinData() As String = Split(acText, "\P")
                    ' A label whose text starts with a break has no handle, so the command ends
                    ' quietly.
                    If peltelinData(0) = "" Then Exit Try
                    ' InStrRev gives the 1-based position of the last space, which equals the
                    ' 0-based index of the character after it. For "AREA 12 1F4" it returns 8, and
                    ' Substring(8) gives "1F4". With no space it returns 0, and the whole
                    ' paragraph is parsed.
                    Dim iPos As Integer = InStrRev(peltelinData(0), " ")
                    Dim iID As Long = Convert.ToInt64(peltelinData(0).Substring(iPos), 16)
                    Dim hID As New Handle(iID)
                    Dim acObjId As ObjectId = db.GetObjectId(False, hID, 0)
                    HighLight(acObjId)
                    CurrentObjectID = acObjId
                    frmMain.RefreshProperties(Nothing, True)
                    ' Waits for any input so the highlight stays visible before it is cleared.
                    GetAnyInput("Enter to continue: ")
                    Unhighlight()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try
                acTrans.Commit()
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Erases each selected label or hatch together with its partner in one locked transaction. A
    ''' label's partner is the hatch whose handle ends its first paragraph. A hatch's partners are
    ''' every MText or MultiLeader in the drawing whose first paragraph ends with that hatch's
    ''' handle. Errors are caught per entity, so one failure does not stop the others.
    ''' </summary>
    Public Shared Sub DeleteLabelArea_Command()
        Try
            Dim iIDs() As ObjectId = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter_MTEXT_MLEADER_HATCH_and_ZalroRa, True)
            If iIDs Is Nothing Then
                ed_WriteMessage("No eligible entities selected.")
                Return
            End If
            ' The document lock is required because objects are erased. Without it, a command
            ' queued from the modeless palette could fail when it writes.
            Using aclDoc As DocumentLock = doc.LockDocument
                Using acTrans As Transaction = doc.TransactionManager.StartTransaction()
                    For Each acObjId As ObjectId In iIDs
                        ' True only for a hatch. It chooses the reverse search for labels instead
                        ' of the handle lookup from label text.
                        Dim searchFlag As Boolean = False
                        Try
                            Dim acText As String = ""
                            Dim acMtext As MText = Nothing
                            Dim acMLeader As MLeader = Nothing
                            Dim acHatch As Hatch = Nothing
                            ' Opened ForWrite so Erase can run inside the same Using. The label
                            ' text is read before erasing, because the later steps need it.
                            Using acObj As DBObject = acTrans.GetObject(acObjId, OpenMode.ForWrite)
                                Select Case acObjId.ObjectClass.DxfName
                                    Case "MTEXT"
                                        acMtext = acObj
                                        acText = acMtext.Contents
                                    Case "MULTILEADER"
                                        acMLeader = acObj
                                        acMtext = acMLeader.MText
                                        acText = acMtext.Contents
                                    Case "HATCH"
                                        acHatch = acObj
                                        ' Handle.ToString gives the handle in hex, the same form
                                        ' the labels carry, so it can be compared directly with
                                        ' the parsed label token.
                                        acText = acHatch.Handle.ToString
                                        searchFlag = True
                                    Case Else
                                        ed_WriteMessage("No eligible entities selected.")
                                        ' Continue For leaves the Using and the Try and moves to
                                        ' the next selected id without erasing anything.
                                        Continue For
                                End Select
                                acObj.Erase()
                                If acMtext IsNot Nothing Then acMtext.Dispose()
                                If acMLeader IsNot Nothing Then acMLeader.Dispose()
                                If acHatch IsNot Nothing Then acHatch.Dispose()
                            End Using
                            If searchFlag Then
                                Dim selectionFilter As New SelectionFilter(acTypValArraySelectionFilter_MTEXT_MLEADER)
                                ' SelectAll scans the whole drawing with the MText/MultiLeader
                                ' filter rather than the user's selection. So every label that
                                ' names the hatch is erased, even ones not picked. A status other
                                ' than OK, such as no labels at all, erases nothing more.
                                Dim acSSPrompt As PromptSelectionResult = ed.SelectAll(selectionFilter)
                                If acSSPrompt.Status = PromptStatus.OK Then
                                    Dim acIDs() As ObjectId = acSSPrompt.Value.GetObjectIds
                                    For Each id As ObjectId In acIDs
                                        ' Opened ForRead, and upgraded only for a matching label
                                        ' at 178. Labels of other areas are therefore never opened
                                        ' for writing.
                                        Using acobj As DBObject = acTrans.GetObject(id, OpenMode.ForRead)
                                            Dim acTextContents As String = ""
                                            Try
                                                Select Case id.ObjectClass.DxfName
                                                    Case "MTEXT"
                                                        acMtext = acobj
                                                        acTextContents = acMtext.Contents
                                                    Case "MULTILEADER"
                                                        acMLeader = acobj
                                                        acMtext = acMLeader.MText
                                                        acTextContents = acMtext.Contents
                                                    Case Else
                                                        ' This Continue For skips only to the next label id
                                                        ' of the inner loop.
                                                        Continue For
                                                End Select
                                                Dim peltelinData() As String = Split(acTextContents, "\P")
                                                If peltelinData(0) <> "" Then
                                                    Dim iPos As Integer = InStrRev(peltelinData(0), " ")
                                                    Dim sID As String = peltelinData(0).Substring(iPos)
                                                    ' Under Option Compare Text a label holding "1f4"
                                                    ' still matches the handle "1F4". Here acText holds
                                                    ' the hatch handle set at 142.
                                                    If sID = acText Then
                                                        acobj.UpgradeOpen()
                                                        acobj.Erase()
                                                    End If
                                                End If
                                                If acMtext IsNot Nothing Then acMtext.Dispose()
                                                If acMLeader IsNot Nothing Then acMLeader.Dispose()
                                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                                            Catch ex As System.Exception
                                                Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                                            End Try
                                        End Using
                                    Next
                                End If
                            Else
                                'try finding hatch
                                Dim acArry() As String = Split(acText, "\P")
                                ' A label with an empty first paragraph has already been erased
                                ' but names no hatch, so the loop moves on.
                                If acArry(0) = "" Then Continue For
                                Dim pos As Integer = InStrRev(acArry(0), " ")
                                Dim acID As Long = Convert.ToInt64(acArry(0).Substring(pos), 16)
                                Dim acHId As New Handle(acID)
                                Dim cid As ObjectId = db.GetObjectId(False, acHId, 0)
                                ' Only a live hatch is erased, so a label that points at another
                                ' kind of entity leaves it alone. An unknown handle throws in
                                ' GetObjectId and is logged by the catch at 207.
                                If cid.ObjectClass.DxfName = "HATCH" AndAlso Not cid.IsErased Then
                                    Using mHatch As Hatch = acTrans.GetObject(cid, OpenMode.ForWrite)
                                        mHatch.Erase()
                                    End Using
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            ' WasErased is expected when a hatch and its label are both selected,
                            ' because the first one processed erases the other. That error is
                            ' ignored. All other errors are logged.
                            If ex.ErrorStatus <> ErrorStatus.WasErased Then Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                        Catch ex As System.Exception
                            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                        End Try
                    Next
                    ' A single commit covers every erase, including those made before a later
                    ' entity failed.
                    acTrans.Commit()
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The command is queued by name rather than calling IdentifyEntity_Command directly, so it
    ''' runs as a normal AutoCAD command from the palette. The trailing space submits it like Enter.
    ''' The next two handlers use the same pattern.
    ''' </summary>
    Private Sub ToolStripButtonIdentifyPayitems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonIdentifyPayitems.Click
        SendStringToExecute("PELTELIN_EMX_IdentifyEntity ", True, False, False)
    End Sub

    Private Sub ToolStripButtonIdentifyAreaFromLabel_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemIdentifyAreaFromLabel.Click
        SendStringToExecute("PELTELIN_EMX_IdentifyAreaFromLabel ", True, False, False)
    End Sub

    Private Sub ToolStripMenuItemIDAreaDelete_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemIDAreaDelete.Click
        SendStringToExecute("PELTELIN_EMX_DeleteLabelArea ", True, False, False)
    End Sub

    Private Sub FindAreaByIDToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FindAreaByIDToolStripMenuItem.Click
        ' Shown modelessly with frmMain as owner, so the drawing stays usable while the find form
        ' is open.
        Dim frm As New formFindID
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmMain, frm)
    End Sub

    Private Sub ToolStripButtonAddToSelected_Click(sender As Object, e As EventArgs) Handles ToolStripButtonAddToSelected.Click
        ' Adding is allowed only when isPayItem(Nothing) returns True. Otherwise the user is told
        ' to pick pay items first.
        If isPayItem(Nothing) Then
            SelectPayItems()
        Else
            Beep()
            ed_WriteMessage("Select pay item(s) to add first.")
        End If
    End Sub

    Private Sub SelectPayItems()
        Dim payItemListView As ListView
        ' Refreshes whichever pay item list is showing, either the full list or the filtered one.
        If lvPayitems.Visible Then
            payItemListView = lvPayitems
        Else
            payItemListView = lvFilteredPayitems
        End If
        RefreshPayitems(payItemListView)
    End Sub

    ''' <summary>
    ''' A single handler serves four menu items that behave as a radio group. All checks are
    ''' cleared, then the sender is checked. Its image is copied to the drop-down button and its
    ''' state is stored in DrawableDisplayState.
    ''' </summary>
    Private Sub HighlightToolStripMenuItems_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemHighlightObjectsWithPayItems.Click, ToolStripMenuItemHighlightObjectsWithoutPayItems.Click, ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Click, ToolStripMenuItemClearHighlight.Click
        Dim mnuItem As ToolStripMenuItem = sender

        ToolStripMenuItemClearHighlight.Checked = False
        ToolStripMenuItemHighlightObjectsWithPayItems.Checked = False
        ToolStripMenuItemHighlightObjectsWithoutPayItems.Checked = False
        ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Checked = False

        ' Matching on the sender's Name works because each Case is a fixed menu item name.
        Select Case mnuItem.Name

            Case ToolStripMenuItemClearHighlight.Name
                ToolStripDropDownButtonHighlightOptions.Image = ToolStripMenuItemClearHighlight.Image
                ToolStripMenuItemClearHighlight.Checked = True
                DrawableDisplayState = DrawableState.ClearHighlight
            Case ToolStripMenuItemHighlightObjectsWithPayItems.Name
                ToolStripDropDownButtonHighlightOptions.Image = ToolStripMenuItemHighlightObjectsWithPayItems.Image
                ToolStripMenuItemHighlightObjectsWithPayItems.Checked = True
                DrawableDisplayState = DrawableState.HightlightObjectsWithPayItems
            Case ToolStripMenuItemHighlightObjectsWithoutPayItems.Name
                ToolStripDropDownButtonHighlightOptions.Image = ToolStripMenuItemHighlightObjectsWithoutPayItems.Image
                ToolStripMenuItemHighlightObjectsWithoutPayItems.Checked = True
                DrawableDisplayState = DrawableState.HightlightObjectsWithoutPayItems
            Case ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Name
                ToolStripDropDownButtonHighlightOptions.Image = ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Image
                ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Checked = True
                DrawableDisplayState = DrawableState.HighlightObjectsWithSelectedPayItems
        End Select

        ' In highlight mode the chosen state is applied through HighLightOnly. In show mode the
        ' overrule is turned off only for DrawableState.None and on for every other state.
        If ToolStripMenuItemToggleHighlightorShow.Checked Then
            HighLightOnly()
        Else
            Select Case DrawableDisplayState
                Case DrawableState.None
                    sDisplay.OverruleOff()
                Case Else
                    sDisplay.OverruleOn()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Flips between highlight mode and show mode and applies the current DrawableDisplayState
    ''' straight away. In highlight mode the overrule is switched off before HighLightOnly runs.
    ''' </summary>
    Private Sub HighlightorShowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemToggleHighlightorShow.Click
        ToolStripMenuItemToggleHighlightorShow.Checked = Not ToolStripMenuItemToggleHighlightorShow.Checked
        If ToolStripMenuItemToggleHighlightorShow.Checked Then
            sDisplay.OverruleOff()
            HighLightOnly()
        Else
            Select Case DrawableDisplayState
                Case DrawableState.None
                    sDisplay.OverruleOff()
                Case Else
                    sDisplay.OverruleOn()
            End Select
        End If
    End Sub

    Private Sub ToolStripSplitButtonHighlightOptions_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripDropDownButtonHighlightOptions.DropDownOpening
        ' Static locals are set only on the first opening. The original "Highlight" captions
        ' therefore survive later renames and can be restored.
        Static HighLightLabel As String = ToolStripMenuItemHighlightObjectsWithPayItems.Text
        Static NoHighlightLabel As String = ToolStripMenuItemHighlightObjectsWithoutPayItems.Text
        Static SelectedHighlightLabel As String = ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Text
        Static ClearHighlight As String = ToolStripMenuItemClearHighlight.Text

        ' Each time the menu opens, the captions match the mode. The saved text is used in
        ' highlight mode, and "Highlight" is replaced by "Show" in show mode.
        If ToolStripMenuItemToggleHighlightorShow.Checked Then
            ToolStripMenuItemHighlightObjectsWithPayItems.Text = HighLightLabel
            ToolStripMenuItemHighlightObjectsWithoutPayItems.Text = NoHighlightLabel
            ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Text = SelectedHighlightLabel
            ToolStripMenuItemClearHighlight.Text = ClearHighlight
        Else
            ToolStripMenuItemHighlightObjectsWithPayItems.Text = HighLightLabel.Replace("Highlight", "Show")
            ToolStripMenuItemHighlightObjectsWithoutPayItems.Text = NoHighlightLabel.Replace("Highlight", "Show")
            ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Text = SelectedHighlightLabel.Replace("Highlight", "Show")
            ' This caption is rebuilt from its current text rather than the saved one. Repeating
            ' the replacement changes nothing once "Show" is already in place.
            ToolStripMenuItemClearHighlight.Text = ToolStripMenuItemClearHighlight.Text.Replace("Highlight", "Show")
        End If

    End Sub

    Private Sub ToolStripMenuItemSelectEntities_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSelectEntities.Click
        ' Only the check mark is toggled here, and nothing else reacts in this handler.
        ToolStripMenuItemSelectEntities.Checked = Not ToolStripMenuItemSelectEntities.Checked
    End Sub

    Private Sub ToolStripDropDownButtonTools_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripDropDownButtonTools.DropDownOpening
        ' Visibility is checked again on each opening, so a change to ShowDebugMenuItem takes
        ' effect the next time the menu opens.
        ToolStripMenuItemDebug.Visible = ShowDebugMenuItem
    End Sub

    Private Sub ToolStripMenuItemShowLayerWarning_CheckedChanged(sender As Object, e As EventArgs) Handles ToolStripMenuItemShowLayerWarning.CheckedChanged
        ' The next three handlers each copy their check state into My.Settings at the moment it
        ' changes.
        My.Settings.ShowLayerWarning = ToolStripMenuItemShowLayerWarning.Checked
    End Sub

    Private Sub ToolStripMenuItemShowDrawingTools_CheckedChanged(sender As Object, e As EventArgs) Handles ToolStripMenuItemShowDrawingTools.CheckedChanged
        My.Settings.ShowDrawingTools = ToolStripMenuItemShowDrawingTools.Checked
        ' The drawing toolstrip is shown or hidden together with the setting.
        ToolStripDraw.Visible = ToolStripMenuItemShowDrawingTools.Checked
    End Sub

    Private Sub ToolStripMenuItemShowToolstripTooltips_CheckedChanged(sender As Object, e As EventArgs) Handles ToolStripMenuItemShowToolstripsTooltips.CheckedChanged
        ' One flag turns tooltips on or off for the general ToolTip component and for every
        ' toolstrip and context menu listed below.
        Dim showToolTips As Boolean = ToolStripMenuItemShowToolstripsTooltips.Checked
        My.Settings.ShowToolstripsTooltips = showToolTips
        ToolTipsGeneral.Active = showToolTips
        ToolStripMain.ShowItemToolTips = showToolTips
        ToolStripDraw.ShowItemToolTips = showToolTips
        ToolStripSearch.ShowItemToolTips = showToolTips
        ContextMenuStripTreeViewPayitem.ShowItemToolTips = showToolTips
        ContextMenuStripListViewPayitem.ShowItemToolTips = showToolTips
        ContextMenuStripHelp.ShowItemToolTips = showToolTips
        ContextMenuStripEntityPayItems.ShowItemToolTips = showToolTips
        ContextMenuStripSelectedPayItems.ShowItemToolTips = showToolTips
    End Sub

    Private Sub ToolStripMenuItemShowObjectProperties_CheckStateChanged(sender As Object, e As EventArgs) Handles ToolStripMenuItemShowObjectProperties.CheckStateChanged
        My.Settings.ShowObjectProperties = ToolStripMenuItemShowObjectProperties.Checked
    End Sub

    Private Sub ToolStripMenuItemTestBlocks_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemTestBlocks.Click
        ' TestBlocks writes its results to the log rather than the command line, so the message
        ' points the user to the log.
        TestBlocks()
        ed_WriteMessage("Check Log File for results. (?)->Log File ")
    End Sub

    Private Sub ToolStripMenuItemVerifyLayers_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemTestLayers.Click
        ' Layer checks also report only to the log file.
        moduleLayers.TestLayers()
        ed_WriteMessage("Check Log File for results. (?)->Log File ")
    End Sub

    Private Sub ToolStripMenuItemVerifyEnvironment_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemVerifyEnvironment.Click
        modulePELTELINEnvironmentInspector.ShowPELTELINEnvironment()
    End Sub

    Private Sub PayItemExceptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PayItemExceptionsToolStripMenuItem.Click
        GetPayItemExceptionsData()
    End Sub

    Private Sub ToolStripMenuItemOptions_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemOptions.Click
        Dim options As New formOptions
        ' The options form is modal, so the palette waits until it is closed.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, options)
    End Sub

    Private Sub ToolStripMenuItemDebug_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemDebug.Click
        GetTableData()
    End Sub

End Class
End Namespace
