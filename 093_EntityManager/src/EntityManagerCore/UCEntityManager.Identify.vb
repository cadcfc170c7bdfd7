' Gives the entity manager control its identify, highlight, tools, help, cursor-badge and
' favorites handlers, and a shared command that deletes labels together with their areas.
' DeleteLabelArea_Command links a label (MTEXT or MULTILEADER) to a hatch through text: the last
' word of the label's first paragraph holds the hatch handle in hex. Erasing a hatch therefore
' also erases every label in the drawing that ends in its handle, and erasing a label erases the
' hatch it names. All of this happens in one transaction. The highlight handlers share
' DrawableDisplayState and the sDisplay overrule, and the settings handlers write menu check
' states to My.Settings. Option Compare Text makes every string "=" and "<>" here
' case-insensitive, including the DXF-name and handle comparisons.
Option Compare Text

Imports System.IO
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports EntityManagerCore.ListViewColumnSorter
Imports PELTELIN.CADD.Civil3D
Imports Main

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits UserControl

    ''' <summary>
    ''' Erases the selected labels and hatches, then their partners. For a hatch, the partners are
    ''' labels whose last first-paragraph word equals its handle. For a label, the partner is the
    ''' hatch whose hex handle it ends with. Each entity gets its own Try, so one failure is logged
    ''' and the loop moves on to the next entity.
    ''' </summary>
    Public Shared Sub DeleteLabelArea_Command()
        Try
            ' A Nothing result ends the command with a message before any lock or transaction is
            ' taken.
            Dim entityIds As ObjectId() = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter_MTEXT_MLEADER_HATCH_and_ZalroRa, True)
            If entityIds Is Nothing Then
                ed_WriteMessage("No eligible entities selected.")
                Exit Sub
            End If
            ' The document is locked because entities are opened for write and erased. A single
            ' transaction covers every selected entity and every partner found.
            Using doclock As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    For Each id As ObjectId In entityIds
                        ' Reset for each entity so that the branch after the Using block follows
                        ' only the entity just processed.
                        Dim isPolygonObject As Boolean = False
                        Try
                            Dim LabelwithArea As String = ""
                            Dim mText As MText = Nothing
                            Dim mLeader As MLeader = Nothing
                            Dim polygonObject As Hatch = Nothing
                            ' Opened ForWrite because the entity itself is always erased, whether
                            ' it is a label or a hatch.
                            Using ent As DBObject = tr.GetObject(id, OpenMode.ForWrite)
                                Select Case id.ObjectClass.DxfName
                                    Case "MTEXT"
                                        mText = CType(ent, MText)
                                        LabelwithArea = mText.Contents
                                    Case "MULTILEADER"
                                        mLeader = CType(ent, MLeader)
                                        mText = mLeader.MText
                                        LabelwithArea = mText.Contents
                                    Case "HATCH"
                                        polygonObject = CType(ent, Hatch)
                                        ' For a hatch, the key is its handle string, which is hex
                                        ' text, for example "1A2B". It is later compared with the
                                        ' last word of each label's first paragraph.
                                        LabelwithArea = polygonObject.Handle.ToString()
                                        isPolygonObject = True
                                    ' Continue For leaves the Using block, which disposes ent, so
                                    ' an unexpected type is neither erased nor used to look up
                                    ' partners.
                                    Case Else
                                        ed_WriteMessage("No eligible entities selected.")
                                        Continue For
                                End Select
                                'erase the selected entity
                                ent.Erase()
                                If mText IsNot Nothing Then
                                    mText.Dispose()
                                End If
                                If mLeader IsNot Nothing Then
                                    mLeader.Dispose()
                                End If
                                If (polygonObject IsNot Nothing) Then
                                    polygonObject.Dispose()
                                End If
                            End Using

                            'logic to iterate thru all the labels in pickset and erase label or area depending on entity that was selected
                            If isPolygonObject Then
                                'iterate mtext and mleader labels looking specifically for handles that match
                                Dim selectionfilter As New SelectionFilter(acTypValArraySelectionFilter_MTEXT_MLEADER)
                                ' Scans the whole drawing for MTEXT and MULTILEADER, not just the
                                ' user's selection. Any status other than OK, such as no labels in
                                ' the drawing, skips the scan.
                                Dim promptSelectionResult As PromptSelectionResult = ed.SelectAll(selectionfilter)
                                If promptSelectionResult.Status = PromptStatus.OK Then
                                    Dim ss As SelectionSet = promptSelectionResult.Value
                                    Dim ssids As ObjectId() = ss.GetObjectIds()
                                    For Each selectedid As ObjectId In ssids
                                        ' Opened ForRead so that non-matching labels are never
                                        ' modified; only a match is upgraded at the erase below.
                                        Using entity As DBObject = tr.GetObject(selectedid, OpenMode.ForRead)
                                            Try
                                                Dim LabelHandle As String = ""
                                                If selectedid.ObjectClass.DxfName = "MTEXT" Then
                                                    mText = CType(entity, MText)
                                                    LabelHandle = mText.Contents
                                                ElseIf selectedid.ObjectClass.DxfName = "MULTILEADER" Then
                                                    mLeader = CType(entity, MLeader)
                                                    mText = mLeader.MText
                                                    LabelHandle = mText.Contents
                                                Else
                                                    Continue For
                                                End If
                                                ' "\P" is the MText paragraph break, so index 0 is
                                                ' the first paragraph. Option Compare Text makes the
                                                ' split also accept "\p". Splitting an empty string
                                                ' still yields one empty element, so index 0 always
                                                ' exists.
                                                Dim splitLabelHandle() As String = Strings.Split(LabelHandle, "\P", , CompareMethod.Text)
                                                If splitLabelHandle(0) <> "" Then
                                                    ' InStrRev is 1-based and Substring is 0-based, so
                                                    ' the result is exactly the text after the last
                                                    ' space. For "ASPHALT 1A2B", the space is at 8 and
                                                    ' Substring(8) gives "1A2B". With no space, InStrRev
                                                    ' returns 0 and the whole paragraph is used.
                                                    Dim pos2 As Integer = InStrRev(splitLabelHandle(0), " ")
                                                    Dim UserInput As String = splitLabelHandle(0).Substring(pos2)
                                                    'determine if label is the same as the one in the line we are erasing, if so erase it
                                                    If UserInput = LabelwithArea Then
                                                        entity.UpgradeOpen()
                                                        entity.Erase()
                                                    End If
                                                End If
                                                If mText IsNot Nothing Then
                                                    mText.Dispose()
                                                End If
                                                If mLeader IsNot Nothing Then
                                                    mLeader.Dispose()
                                                End If
                                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                Log.[Error]("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                                            Catch ex As System.Exception
                                                Log.[Error]("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                                            End Try
                                        End Using
                                    Next
                                End If
                            Else
                                ' Same first-paragraph, last-word parsing as the hatch branch,
                                ' applied here to the erased label's own contents.
                                Dim splitLabelHandle() As String = Strings.Split(LabelwithArea, "\P", , CompareMethod.Text)
                                If splitLabelHandle(0) <> "" Then
                                    Dim pos2 As Integer = InStrRev(splitLabelHandle(0), " ")
                                    Dim UserInput As String = splitLabelHandle(0).Substring(pos2)
                                    'find the area whose handle is named in the label and erase it
                                    Dim intVal As Long = Convert.ToInt64(UserInput, 16)
                                    Dim handle As New Handle(intVal)
                                    Dim objId2 As ObjectId
                                    ' The handle is resolved to an ObjectId in the current
                                    ' database. If it names something other than a hatch, Case
                                    ' Else leaves that object untouched.
                                    objId2 = db.GetObjectId(False, handle, 0)
                                    Select Case objId2.ObjectClass.DxfName
                                        Case "HATCH"
                                            ' A hatch erased earlier in this run is skipped, for
                                            ' example when both it and its label were in the
                                            ' selection.
                                            If objId2.IsErased Then
                                            Else
                                                Using hatchObject As Hatch = tr.GetObject(objId2, OpenMode.ForWrite)
                                                    hatchObject.Erase()
                                                End Using
                                            End If
                                        Case Else
                                            Continue For
                                    End Select
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            ' WasErased is ignored on purpose. It arises, for example, when a
                            ' label erased during a hatch's scan also appears later in entityIds,
                            ' and opening it again ForWrite throws.
                            If ex.ErrorStatus = Autodesk.AutoCAD.Runtime.ErrorStatus.WasErased Then
                            Else
                                Log.[Error]("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                            End If
                        Catch ex As System.Exception
                            Log.[Error]("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                        End Try
                    Next
                    ' A single commit after the loop, so every erase that succeeded is kept even
                    ' if other entities failed.
                    tr.Commit()
                End Using
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Catches failures outside the per-entity loop, such as the selection, the lock or the
            ' commit; the transaction is then disposed without committing.
            Log.[Error]("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.[Error]("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripButtonIdentifyPayitems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonIdentifyPayitems.Click
        ' Queues the command text; the trailing space ends the command name the way Enter would.
        SendStringToExecute("PELTELIN_EMX_IdentifyEntity ", True, False, False)
    End Sub

    ''' <summary>
    ''' Menu item handler that queues the identify-area-from-label command the same way as the
    ''' identify button.
    ''' </summary>
    Private Sub ToolStripButtonIdentifyAreaFromLabel_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemIdentifyAreaFromLabel.Click
        SendStringToExecute("PELTELIN_EMX_IdentifyAreaFromLabel ", True, False, False)
    End Sub

    Private Sub ToolStripMenuItemIDAreaDelete_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemIDAreaDelete.Click
        ' Runs DeleteLabelArea_Command through the command line, so it executes in command
        ' context.
        SendStringToExecute("PELTELIN_EMX_DeleteLabelArea ", True, False, False)
    End Sub

    Private Sub FindAreaByIDToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FindAreaByIDToolStripMenuItem.Click
        Dim idFinder As New formFindID
        ' Shown modeless, so the drawing stays usable while the find dialog is open.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmMain, idFinder)
    End Sub


    Private Sub ToolStripButtonAddToSelected_Click(sender As Object, e As EventArgs) Handles ToolStripButtonAddToSelected.Click

        ' Adds only when isPayItem reports a pay item; otherwise it beeps and prompts the user.
        If isPayItem() Then
            SelectPayItems()
        Else
            Beep()
            ed_WriteMessage("Select pay item(s) to add first.")
        End If

    End Sub

    ''' <summary>
    ''' Refreshes whichever list is showing: the tree-backed list or the filtered list.
    ''' </summary>
    Private Sub SelectPayItems()
        Dim currentlistview As ListView
        If lvPayitems.Visible Then
            currentlistview = lvPayitems
        Else
            currentlistview = lvFilteredPayitems
        End If
        RefreshPayitems(currentlistview)

    End Sub

    ''' <summary>
    ''' A single handler for four menu items, which act as a radio group; the clicked sender decides
    ''' the new DrawableDisplayState.
    ''' </summary>
    Private Sub HighlightToolStripMenuItems_Click(sender As Object, e As EventArgs) Handles _
        ToolStripMenuItemClearHighlight.Click,
        ToolStripMenuItemHighlightObjectsWithPayItems.Click,
        ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Click,
        ToolStripMenuItemHighlightObjectsWithoutPayItems.Click

        Dim dratDisplay As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        ' All four checks are cleared first, so exactly the clicked item ends up checked and its
        ' image is copied to the drop-down button.
        ToolStripMenuItemClearHighlight.Checked = False
        ToolStripMenuItemHighlightObjectsWithPayItems.Checked = False
        ToolStripMenuItemHighlightObjectsWithoutPayItems.Checked = False
        ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Checked = False

        ' The sender is matched by its Name, so each menu item must keep a unique Name.
        Select Case dratDisplay.Name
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

        ' When the toggle is checked, highlight mode is used; otherwise show mode switches the
        ' overrule on for any state except ClearHighlight.
        If ToolStripMenuItemToggleHighlightorShow.Checked Then
            HighLightOnly()
        Else
            If DrawableDisplayState <> DrawableState.ClearHighlight Then
                sDisplay.OverruleOn()
            Else
                sDisplay.OverruleOff()
            End If
        End If

    End Sub

    Private Sub HighlightorShowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemToggleHighlightorShow.Click
        ' Flips the check in code before reading it. Entering highlight mode turns the overrule
        ' off first, so show and highlight are never active together.
        ToolStripMenuItemToggleHighlightorShow.Checked = Not ToolStripMenuItemToggleHighlightorShow.Checked
        If ToolStripMenuItemToggleHighlightorShow.Checked Then
            sDisplay.OverruleOff()
            HighLightOnly()
        Else
            If DrawableDisplayState <> DrawableState.ClearHighlight Then
                sDisplay.OverruleOn()
            Else
                sDisplay.OverruleOff()
            End If
        End If
    End Sub

    Private Sub ToolStripSplitButtonHighlightOptions_DropDownOpening(sender As Object, e As EventArgs) Handles _
        ToolStripDropDownButtonHighlightOptions.DropDownOpening

        ' Static locals capture the original "Highlight" captions on the first opening only.
        ' Because of this, later openings rebuild the "Show" captions from the originals instead
        ' of from already-replaced text.
        Static withPayItems As String = ToolStripMenuItemHighlightObjectsWithPayItems.Text
        Static withoutPayItems As String = ToolStripMenuItemHighlightObjectsWithoutPayItems.Text
        Static withSelectedPayitems As String = ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Text
        Static clearHighlight As String = ToolStripMenuItemClearHighlight.Text
        ' In highlight mode the captions are restored from the captured originals.
        If ToolStripMenuItemToggleHighlightorShow.Checked Then
            ToolStripMenuItemHighlightObjectsWithPayItems.Text = withPayItems
            ToolStripMenuItemHighlightObjectsWithoutPayItems.Text = withoutPayItems
            ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Text = withSelectedPayitems
            ToolStripMenuItemClearHighlight.Text = clearHighlight
        Else
            ToolStripMenuItemHighlightObjectsWithPayItems.Text = withPayItems.Replace("Highlight", "Show")
            ToolStripMenuItemHighlightObjectsWithoutPayItems.Text = withoutPayItems.Replace("Highlight", "Show")
            ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Text =
                withSelectedPayitems.Replace("Highlight", "Show")
            ToolStripMenuItemClearHighlight.Text = ToolStripMenuItemClearHighlight.Text.Replace("Highlight", "Show")
        End If

    End Sub

    Private Sub ToolStripMenuItemSelectEntities_Click(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemSelectEntities.Click
        ' Only toggles the check; other code must read this state to act on it.
        ToolStripMenuItemSelectEntities.Checked = Not ToolStripMenuItemSelectEntities.Checked
    End Sub

    Private Sub ToolStripDropDownButtonTools_DropDownOpening(sender As Object, e As EventArgs) _
        Handles ToolStripDropDownButtonTools.DropDownOpening
        ' Re-evaluated on every opening, so changes to ShowDebugMenuItem take effect without
        ' rebuilding the menu.
        ToolStripMenuItemDebug.Visible = ShowDebugMenuItem
    End Sub

    Private Sub ToolStripMenuItemShowLayerWarning_CheckedChanged(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemShowLayerWarning.CheckedChanged
        ' Writes the check state to user settings on every change, including changes made in code
        ' while loading.
        My.Settings.ShowLayerWarning = ToolStripMenuItemShowLayerWarning.Checked
    End Sub

    Private Sub ToolStripMenuItemShowDrawingTools_CheckedChanged(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemShowDrawingTools.CheckedChanged
        My.Settings.ShowDrawingTools = ToolStripMenuItemShowDrawingTools.Checked
        ' The drawing toolstrip's visibility follows the same check that is saved to settings.
        ToolStripDraw.Visible = ToolStripMenuItemShowDrawingTools.Checked
    End Sub

    Private Sub ToolStripMenuItemShowToolstripTooltips_CheckedChanged(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemShowToolstripsTooltips.CheckedChanged
        ' A single value is saved and applied to the general tooltip component, the three
        ' toolstrips and all five context menus.
        Dim myvalue As Boolean = ToolStripMenuItemShowToolstripsTooltips.Checked
        My.Settings.ShowToolstripsTooltips = myvalue
        ToolTipsGeneral.Active = myvalue
        ToolStripMain.ShowItemToolTips = myvalue
        ToolStripDraw.ShowItemToolTips = myvalue
        ToolStripSearch.ShowItemToolTips = myvalue
        ContextMenuStripTreeViewPayitem.ShowItemToolTips = myvalue
        ContextMenuStripListViewPayitem.ShowItemToolTips = myvalue
        ContextMenuStripHelp.ShowItemToolTips = myvalue
        ContextMenuStripEntityPayItems.ShowItemToolTips = myvalue
        ContextMenuStripSelectedPayItems.ShowItemToolTips = myvalue
    End Sub


    Private Sub ToolStripMenuItemShowObjectProperties_CheckStateChanged(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemShowObjectProperties.CheckStateChanged
        ' Uses CheckStateChanged rather than CheckedChanged, but the saved value is still the
        ' Boolean Checked.
        My.Settings.ShowObjectProperties = ToolStripMenuItemShowObjectProperties.Checked
    End Sub

    Private Sub ToolStripMenuItemTestBlocks_Click(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemTestBlocks.Click
        ' The test writes its results to the log, which is why the user is pointed to the log
        ' file.
        moduleBlocks.TestBlocks()
        ed_WriteMessage("Check Log File for results. (?)->Log File ")
    End Sub

    Private Sub ToolStripMenuItemVerifyLayers_Click(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemTestLayers.Click
        ' Same pattern as the block test: results go to the log, not to the command line.
        moduleLayers.TestLayers()
        ed_WriteMessage("Check Log File for results. (?)->Log File ")
    End Sub

    Private Sub ToolStripMenuItemVerifyEnvironment_Click(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemVerifyEnvironment.Click
        ShowPELTELINEnvironment()
    End Sub

    Private Sub PayItemExceptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) _
        Handles PayItemExceptionsToolStripMenuItem.Click
        GetPayItemExceptionsData()
    End Sub

    Private Sub ToolStripMenuItemOptions_Click(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemOptions.Click
        ' Using disposes the modal options form once the dialog closes.
        Using myFormOptions As New formOptions
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, myFormOptions)
        End Using
    End Sub

    Private Sub ToolStripMenuItemDebug_Click(sender As Object, e As EventArgs) _
        Handles ToolStripMenuItemDebug.Click

        ' The debug menu item, visible only when ShowDebugMenuItem is set, calls GetTableData.
        GetTableData()

    End Sub

    Private Sub ReadmeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _
        ReadmeToolStripMenuItem.Click
        Using myFormReadme As New formReadme
            ' Shown modal with frmMain as owner; Using disposes the form after the dialog closes.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(moduleMain.frmMain, myFormReadme)
        End Using
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _
        AboutToolStripMenuItem.Click
        Using myFormAboutBox As New formAboutBox
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(moduleMain.frmMain, myFormAboutBox)
        End Using
    End Sub


    Private Sub LogFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _
        LogFileToolStripMenuItem.Click
        Dim fi As FileInfo
        ' Opens the log only if the file exists; otherwise the click does nothing.
        fi = New FileInfo(Log.Filepath)
        If fi.Exists Then
            OpenFileCommand(fi)
        End If
    End Sub


    Private Sub ReferenceGuideToolStripMenuItem_Click(sender As Object, e As EventArgs) _
        Handles ReferenceGuideToolStripMenuItem.Click
        Dim fi As FileInfo
        ' Same existence check for the reference guide path held in ZalroRaReferenceGuide.
        fi = New FileInfo(ZalroRaReferenceGuide)
        If fi.Exists Then
            OpenFileCommand(fi)
        End If
    End Sub


    ''' <summary>
    ''' Marks the entity under the cursor as belonging to EMX and records whether it is a hatch.
    ''' Clearing isNotEMXEntity means a later ShowBadge(False) will not remove the badge until that
    ''' flag is set again.
    ''' </summary>
    Public Shared Sub UnderEMXInfluence(Optional ByVal isHatch As Boolean = False)
        isNotEMXEntity = False
        isEMXHatch = isHatch
        ShowBadge(True)
    End Sub

    Public Shared Sub ShowBadge(Show As Boolean)
        Dim cur As CursorBadgeUtilities
        If Show Then
            ' The badge image is converted once and cached in _img; the temporary Bitmap is
            ' disposed after conversion.
            If _img Is Nothing Then

                Using bmap As New Bitmap(My.Resources.EMXTRUCK)
                    _img = Internal.Utils.ConvertBitmapToAcGiImageBGRA32Ex(bmap)
                End Using
            End If
            cur = New Autodesk.AutoCAD.EditorInput.CursorBadgeUtilities()
            ' Adds the cached image as a supplemental cursor badge with priority 1.
            cur.AddSupplementalCursorImage(_img, 1)
        Else
            ' Removal happens only when isNotEMXEntity is set, and only if a badge is present and
            ' an image was ever created.
            If isNotEMXEntity Then
                cur = New Autodesk.AutoCAD.EditorInput.CursorBadgeUtilities()

                If cur.HasSupplementalCursorImage() Then
                    If _img IsNot Nothing Then
                        cur.RemoveSupplementalCursorImage(_img)
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub ToolStripSearch_MouseEnter(sender As Object, e As EventArgs) Handles ToolStripSearch.MouseEnter
        ' A floating palette (DockSides.None) is skipped; only a docked palette moves focus to the
        ' search toolstrip on hover.
        If ps.Dock.Equals(Autodesk.AutoCAD.Windows.DockSides.None) Then
        Else
            ToolStripSearch.Focus()
        End If

    End Sub


    Private Sub FavoritesToolStripDropDownButton_DropDownOpening(sender As Object, e As EventArgs) Handles _
        FavoritesToolStripDropDownButton.DropDownOpening
        RemoveFromFavoritesToolStripMenuItem.Enabled = False
        ' Remove is enabled only when the drop-down holds more than three items.
        If FavoritesToolStripDropDownButton.DropDownItems.Count > 3 Then
            RemoveFromFavoritesToolStripMenuItem.Enabled = True
        End If
    End Sub

    Private Sub FavoritesToolStripDropDownButton_DropDownItemClicked(sender As Object,
                                                                     e As ToolStripItemClickedEventArgs) _
        Handles FavoritesToolStripDropDownButton.DropDownItemClicked
        ' Only items carrying a Favorite in Tag are handled, so untagged menu commands in the same
        ' drop-down are ignored. A cancel is sent before the pay item is located.
        If e.ClickedItem.Tag IsNot Nothing Then
            SendCancel_Command(1)
            Dim myFavorite As Favorite = CType(e.ClickedItem.Tag, Favorite)
            LocatePayitem(myFavorite, True)
        End If
    End Sub

    Private Sub AddToFavoritesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _
        AddToFavoritesToolStripMenuItem.Click, ToolStripMenuItemAddFavorites2.Click
        Dim bAddedToFavorites As Boolean = False
        ' In the tree view, each selected list item is paired with the selected tree node. In the
        ' filtered view, each item supplies its own original node through its EntityAttributes
        ' tag.
        If ListViewPayitems.Visible Then
            ' Both a selected tree node and at least one selected list item are required;
            ' otherwise nothing is added.
            If TreeViewPayitems.SelectedNode Is Nothing Then Exit Sub
            If ListViewPayitems.SelectedItems.Count = 0 Then Exit Sub
            For Each lvi As ListViewItem In ListViewPayitems.SelectedItems
                Dim selectednode As TreeNode = TreeViewPayitems.SelectedNode
                If AddToFavorites(selectednode, lvi) Then
                    bAddedToFavorites = True
                End If
            Next
        Else
            'filtered view
            If ListViewFilteredPayitems.SelectedItems.Count = 0 Then Exit Sub
            For Each lvi As ListViewItem In ListViewFilteredPayitems.SelectedItems
                Dim selectednode As TreeNode = CType(lvi.Tag, EntityAttributes).NodeOriginal
                If AddToFavorites(selectednode, lvi) Then
                    bAddedToFavorites = True
                End If
            Next
        End If

        ' The message appears only if at least one AddToFavorites call returned True.
        If bAddedToFavorites Then
            ed_WriteMessage("Selected pay item(s) added to favorites list.")
        End If


    End Sub

    ''' <summary>
    ''' Records the selected item as CurrentPath before a filter changes the view. Sub-items 1 to 3
    ''' are read as description, layer and block, so the list needs at least four columns. Only
    ''' AutoCAD runtime exceptions are caught here; other exception types propagate to the caller.
    ''' </summary>
    Private Sub SaveCurrentPayitemPath(lvi As ListViewItem)
        ' Will Save the selected Path in the Treeview prior to the Filter being applied  
        If Not Initialized Then Exit Sub
        Try
            Dim nodeOriginal As TreeNode = CType(lvi.Tag, EntityAttributes).NodeOriginal
            If nodeOriginal IsNot Nothing Then
                ' The full path is the node path plus the item text, for example node
                ' "Roadway\Paving" and item "1A" give "Roadway\Paving\1A".
                CurrentPath = New Favorite(nodeOriginal.FullPath & "\" & lvi.Text)
                CurrentPath.Description = lvi.SubItems(1).Text
                CurrentPath.Layer = lvi.SubItems(2).Text
                CurrentPath.Block = lvi.SubItems(3).Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.[Error]("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
