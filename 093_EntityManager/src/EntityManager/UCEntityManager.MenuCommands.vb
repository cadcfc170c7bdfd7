' Handles the control's menu and toolbar clicks for pay items: list edits (edit, insert a copy,
' delete), CSV export, opening, saving and importing the pay-item database, view layout, and
' drawing commands that attach, copy or strip pay-item xdata on entities. Handlers that change the
' drawing do not do the work themselves. They queue a command string with SendStringToExecute, and
' the matching Shared *_Command methods then run the selection and xdata steps. List edits record
' the tree nodes they touch and then call UpdateTreeNodes, which rebuilds each node's Tag
' Collection from the current rows, so rows must be added or removed before that call. Errors are
' logged through Main.Log and not rethrown.
Option Compare Text

Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Private Sub ToolStripMenuItemRemovePayItemFromEntities_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemRemovePayItemFromEntities.Click
        ' The selection is checked before the command is queued, so a click with nothing selected
        ' never reaches the command line.
        If getVisiblePayitemListview.SelectedItems.Count = 0 Then
            Beep()
            ed_WriteMessage("No pay item selected.")
            Return
        End If
        ' The trailing space ends the command name so the queued string runs as a command; the
        ' other command strings in this file follow the same pattern.
        SendStringToExecute("PELTELIN_EMX_RemovePayItems ", True, False, False)
    End Sub

    ''' <summary>
    ''' Writes the rows of ListViewFilteredPayitems, not the full pay-item list, one line per row
    ''' with eight fields joined by ", " and no header row.
    ''' </summary>
    Private Sub ToolStripMenuItemExport_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemExport.Click
        Try
            With SaveFileDialogExportCSV
                If .ShowDialog = DialogResult.OK Then
                    Dim myFileInfo = New IO.FileInfo(.FileName)
                    ' A StreamWriter opened on a path replaces any existing file instead of
                    ' appending to it.
                    Using sw As IO.StreamWriter = New IO.StreamWriter(myFileInfo.FullName)
                        For Each lvi As System.Windows.Forms.ListViewItem In ListViewFilteredPayitems.Items
                            'PayItem,PayItemDescription,ComputeMethodType,ComputeMethod,Layer,Block,BlockScale,BlockLibrary
                            Dim factDetail = TryCast(lvi.Tag, EntityAttributes)
                            ' Commas inside Description and ComputeMethod become semicolons so the
                            ' column count stays at eight; for example "Pipe, 18in" is written as
                            ' "Pipe; 18in". The other fields are written unchanged.
                            sw.WriteLine(factDetail.PayItem & ", " & factDetail.Description.Replace(",", ";") & ", " & factDetail.ComputeMethodType.ToString & ", " & factDetail.ComputeMethod.Replace(",", ";") & ", " & factDetail.Layer & ", " & factDetail.Block & ", " & factDetail.BlockScale & ", " & factDetail.BlockLibrary)
                        Next
                    End Using
                    ' The count reported is the number of rows in the list.
                    ed_WriteMessage(ListViewFilteredPayitems.Items.Count.ToString() & " written to " & myFileInfo.FullName & ".")
                End If
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripMenuItemEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemEdit.Click
        ' The clicked item's Owner is the context menu, and its SourceControl tells which list
        ' view opened the menu.
        Dim lvc As ContextMenuStrip = CType(sender, ToolStripMenuItem).Owner
        Dim lv As ListView
        ' With no source control the code falls back to CurrentListView. Any source other than
        ' ListViewPayitems is treated as ListViewFilteredPayitems.
        If lvc.SourceControl Is Nothing Then lv = CurrentListView Else If lvc.SourceControl Is ListViewPayitems Then lv = ListViewPayitems Else lv = ListViewFilteredPayitems

        Try
            ' With no focused row, lvi is Nothing and setting Selected raises; the
            ' System.Exception catch logs it.
            Dim lvi As ListViewItem = lv.FocusedItem
            ' Clearing the selection first leaves the focused row as the only selected row when
            ' EditPayItem runs.
            lv.SelectedItems.Clear()
            lvi.Selected = True
            EditPayItem(lvi)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripMenuItemInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemInsert.Click
        ' Collects each distinct original tree node once, so every affected node is rebuilt a
        ' single time after the inserts.
        Dim nodes As New List(Of System.Windows.Forms.TreeNode)
        Try
            ' With nothing selected, the focused row is used instead. If there is no focused row
            ' either, this raises, the error is logged, and UpdateTreeNodes still runs on the
            ' empty list.
            If ListViewPayitems.SelectedItems.Count = 0 Then ListViewPayitems.FocusedItem.Selected = True
            For Each lvi As ListViewItem In ListViewPayitems.SelectedItems
                Dim index As Integer = lvi.Index
                ' The copy is inserted directly below its source row at index + 1.
                Dim lvi2 As ListViewItem = ListViewPayitems.Items.Insert(index + 1, lvi.Clone)
                Dim ea As EntityAttributes = DirectCast(lvi2.Tag, EntityAttributes).Clone
                ' NodeOriginal is taken from the source row so that UpdateTreeNodes groups the
                ' copy under the same tree node.
                ea.NodeOriginal = DirectCast(lvi.Tag, EntityAttributes).NodeOriginal
                lvi2.Tag = ea
                If nodes.Contains(ea.NodeOriginal) = False Then nodes.Add(ea.NodeOriginal)
            Next
            'forces update if pay item is listed twice and insert orginal
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        ' This runs outside the Try, so nodes gathered before any error are still rebuilt.
        UpdateTreeNodes(nodes)
    End Sub

    ''' <summary>
    ''' Removes a row and records the affected tree nodes in the shared NodesNeedUpdating list, but
    ''' does not rebuild them. A caller must set NodesNeedUpdating to a list beforehand and call
    ''' UpdateTreeNodes afterwards, as the Delete handler does.
    ''' </summary>
    Public Sub DeleteListItem(ByVal lvi As ListViewItem)
        Dim listViewItemOriginal, listViewItemAlternate As ListViewItem
        Dim nodeAlternate, nodeOriginal As TreeNode
        Try
            ' A row linked to an alternate is removed together with its partner. The original and
            ' alternate rows are both removed and both nodes recorded; lvi itself is removed only
            ' as one of that pair.
            If DirectCast(lvi.Tag, EntityAttributes).ListViewItemAlternate IsNot Nothing Then
                listViewItemOriginal = DirectCast(lvi.Tag, EntityAttributes).ListViewItemOriginal
                listViewItemAlternate = DirectCast(lvi.Tag, EntityAttributes).ListViewItemAlternate
                nodeOriginal = DirectCast(lvi.Tag, EntityAttributes).NodeOriginal
                nodeAlternate = DirectCast(lvi.Tag, EntityAttributes).NodeAlternate
                ' The Contains checks keep duplicates out, so a node shared by several deleted
                ' rows is rebuilt once.
                If Not NodesNeedUpdating.Contains(nodeOriginal) Then NodesNeedUpdating.Add(nodeOriginal)
                If Not NodesNeedUpdating.Contains(nodeAlternate) Then NodesNeedUpdating.Add(nodeAlternate)
                listViewItemOriginal.Remove()
                listViewItemAlternate.Remove()
            Else
                nodeOriginal = DirectCast(lvi.Tag, EntityAttributes).NodeOriginal
                If Not NodesNeedUpdating.Contains(nodeOriginal) Then NodesNeedUpdating.Add(nodeOriginal)
                lvi.Remove()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripMenuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemDelete.Click
        If ListViewPayitems.SelectedItems.Count = 0 Then Exit Sub

        ' A fresh list per click keeps nodes from earlier deletes from being rebuilt again;
        ' DeleteListItem adds to this field.
        NodesNeedUpdating = New List(Of System.Windows.Forms.TreeNode)
        For Each lvi As ListViewItem In ListViewPayitems.SelectedItems
            DeleteListItem(lvi)
        Next
        ' The rebuild waits until every deletion is done, so each node's collection reflects the
        ' final set of rows.
        UpdateTreeNodes(NodesNeedUpdating)
    End Sub


    ''' <summary>
    ''' Rebuilds each given node's Tag Collection from the rows of ListViewPayitems, so every node's
    ''' Tag must hold a Collection. A row whose check fails (e.g. its Tag is Nothing) is skipped;
    ''' outside the row checks only AutoCAD runtime exceptions are swallowed.
    ''' </summary>
    Public Sub UpdateTreeNodes(ByVal nodes As List(Of System.Windows.Forms.TreeNode))
        Dim nodeHasItem As Boolean
        Try
            For Each node As TreeNode In nodes
                If node Is Nothing = False Then
                    DirectCast(node.Tag, Collection).Clear()
                    ' The marker flag is reset for each node because every node rescans the whole
                    ' list from the top.
                    nodeHasItem = False
                    For Each lvi As ListViewItem In ListViewPayitems.Items
                        ' Rows are scanned in list order. Rows before the FDOTAECCategoryTitle row
                        ' match only by NodeOriginal. From that row on, a row with an alternate
                        ' matches by NodeAlternate and a row without one matches by NodeOriginal.
                        ' For example, with rows A, marker, B, where B has alternate node N2,
                        ' rebuilding N2 adds B and not A.
                        If lvi.Text = FDOTAECCategoryTitle Then nodeHasItem = True
                        Try
                            ' A row whose Tag is Nothing raises here; the inner catch skips that
                            ' row and the scan continues with the next one.
                            If lvi.Tag.GetType.Equals(GetType(EntityAttributes)) Then
                                If Not nodeHasItem Then
                                    If DirectCast(lvi.Tag, EntityAttributes).NodeOriginal.Equals(node) Then
                                        DirectCast(node.Tag, Collection).Add(lvi)
                                    End If
                                Else
                                    If DirectCast(lvi.Tag, EntityAttributes).ListViewItemAlternate Is Nothing Then
                                        If DirectCast(lvi.Tag, EntityAttributes).NodeOriginal.Equals(node) Then
                                            DirectCast(node.Tag, Collection).Add(lvi)
                                        End If
                                    Else
                                        If DirectCast(lvi.Tag, EntityAttributes).NodeAlternate.Equals(node) Then
                                            DirectCast(node.Tag, Collection).Add(lvi)
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Catch ex As System.Exception
                        End Try
                    Next
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub


    Private Sub ToolStripMenuItemSetLayerOnly_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSetLayerOnly.Click
        ' The Boolean returned by isPayItemLayerSet chooses which of the two messages is shown.
        If isPayItemLayerSet(True) Then
            ed_WriteMessage("Layer IS valid or accepted by user for current file.")
        Else
            ed_WriteMessage("Layer NOT accepted for current file or NOT found in the CombinedLayers template.")
        End If
    End Sub

    Private Sub ToolStripMenuItemSelectedPayItemsListActive_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSelectedPayItemsListActive.Click
        TabControl1.SelectedTab = TabPageSelected
    End Sub

    Private Sub ToolStripMain_MouseEnter(sender As Object, e As EventArgs) Handles ToolStripMain.MouseEnter
    End Sub

    Private Sub TextBoxDatabasePath_Click(sender As Object, e As EventArgs) Handles TextBoxDatabasePath.Click
        ' Clicking the path box runs the same handler as the Open menu item; the sender and
        ' arguments are not used.
        ToolStripMenuItemOpenPayitemDatabase_Click(New Object, New EventArgs)
    End Sub

    Private Sub TextBoxDatabasePath_MouseEnter(sender As Object, e As EventArgs) Handles TextBoxDatabasePath.MouseEnter
        ' Highlights the box on hover as a cue that it can be clicked; the back color is reset on
        ' MouseLeave.
        TextBoxDatabasePath.BackColor = ButtonHighlight
    End Sub

    Private Sub TextBoxDatabasePath_MouseLeave(sender As Object, e As EventArgs) Handles TextBoxDatabasePath.MouseLeave
        TextBoxDatabasePath.BackColor = Control.DefaultBackColor
    End Sub

    Private Sub ToolStripMenuItemOpenPayitemDatabase_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemOpenPayitemDatabase.Click
        ' Passes no file name, and False for SaveCurrentPath, so after a successful open the
        ' earlier CustomDatabasePath is not put back.
        OpenPayitemDatabaseLoad(Nothing, False)
    End Sub

    Private Sub ToolStripMenuItemSavePayitemDatabase_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSavePayitemDatabase.Click
        SavePayitemDatabase(False, False, "")
    End Sub

    Private Sub ToolStripMenuItemSaveAsPayitemDatabase_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSaveAsPayitemDatabase.Click
        ' Clearing CustomDatabasePath is the only difference from the Save handler;
        ' SavePayitemDatabase receives the same arguments in both.
        Proj.CustomDatabasePath = ""
        SavePayitemDatabase(False, False, "")
    End Sub

    Private Sub ToolStripMenuItemExportPayitems_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemExportPayitems.Click
        ExportPayitemDatabase()
    End Sub

    Private Sub ToolStripMenuItemImportDefault_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemImportDefault.Click
        ' The cursor stays in wait mode during the import and is reset after the Try. Only AutoCAD
        ' runtime exceptions are caught here.
        frmMain.Cursor = Cursors.WaitCursor
        Try
            ' The custom path is cleared before the import runs.
            Proj.CustomDatabasePath = ""
            ImportPayitemDatabases(True)
            LoadFavoritesMenu() 'ImportFavorites not needed path handles cases ' 7/22/2014
            ed_WriteMessage("Loading finished.")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        frmMain.Cursor = Cursors.Default
    End Sub

    Public Sub OpenPayitemDatabaseLoad(ByVal fname As String, Optional ByVal SaveCurrentPath As Boolean = True)
        ' The path is captured before OpenPayitemDatabase runs so it can be restored afterwards
        ' when SaveCurrentPath is True. In that case, loading a file this way leaves the project's
        ' recorded database path unchanged.
        Dim currentDatabase As String = Proj.CustomDatabasePath
        ' When the open returns False, nothing else happens: the cursor, tree and favorites are
        ' left as they were.
        If OpenPayitemDatabase(fname) Then
            frmMain.Cursor = Cursors.WaitCursor
            Try
                LoadBlocksAutoComplete() 'refresh dropdown list for new blocks
                ed_WriteMessage("Initializing pay items categories.")
                ' Repaints the form so the message and wait cursor show before the longer tree
                ' initialization starts.
                frmMain.Refresh()
                EntityManagerDatabase.Initialize(TreeViewPayitems.Nodes) 'prepare all items to be placed on the treeview structure
                LoadFavoritesMenu()
                ed_WriteMessage("Loading finished.")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
            ' The restore runs even when the Try above caught an error.
            If SaveCurrentPath = True Then Proj.CustomDatabasePath = currentDatabase
            frmMain.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ToolStripDropDownButtonView_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripDropDownButtonView.DropDownOpening
        ' Horizontal layout only matters while the categories panel is shown, so the option is
        ' disabled while categories are hidden.
        HorizontalViewToolStripMenuItem.Enabled = ShowCategoriesToolStripMenuItem.Checked
    End Sub


    Public Sub ToolStripMenuItemsCategories_ButtonClick(sender As Object, e As EventArgs) Handles ShowCategoriesToolStripMenuItem.Click, HideCategoriesToolStripMenuItem.Click
        ' visible starts True, so a sender whose name matches neither item shows the panel and
        ' leaves both items unchecked.
        Dim visible As Boolean = True
        Dim tsb As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The two items act as a radio pair: both are cleared first, then the clicked one is
        ' checked.
        ShowCategoriesToolStripMenuItem.Checked = False
        HideCategoriesToolStripMenuItem.Checked = False
        ' The case is chosen by control name; under Option Compare Text that comparison ignores
        ' case.
        Select Case tsb.Name
            Case ShowCategoriesToolStripMenuItem.Name
                ShowCategoriesToolStripMenuItem.Checked = True
                visible = True
            Case HideCategoriesToolStripMenuItem.Name
                HideCategoriesToolStripMenuItem.Checked = True
                visible = False
                CheckBoxDrawWithCheckedPayItems.Checked = False 'prevents drawing of unselected pay items
        End Select
        ' Panel1 of the split container holds the categories and is collapsed while they are
        ' hidden.
        SplitContainerMainPayitemCategoriesAndListView.Panel1Collapsed = Not visible
    End Sub

    Private Sub HorizontalViewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HorizontalViewToolStripMenuItem.Click
        ' The item's Checked state at click time chooses the split orientation.
        If HorizontalViewToolStripMenuItem.Checked Then
            SplitContainerMainPayitemCategoriesAndListView.Orientation = Windows.Forms.Orientation.Horizontal
        Else
            SplitContainerMainPayitemCategoriesAndListView.Orientation = Windows.Forms.Orientation.Vertical
        End If
    End Sub
    Public Sub ToolStripButtonReplacePayitems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonReplacePayitems.Click
        ShowSelectedPayitemsWarningFlag = True 'all selected entities will appear as a pay item is selected in the list, warns when option is greyed out
        SendStringToExecute("PELTELIN_EMX_ReplacesPayitems ", True, False, False)
    End Sub
    ''' <summary>
    ''' Same assignment path as Append, with Replace set to True.
    ''' </summary>
    Shared Sub ReplacesPayitems_Command()
        AssignsPayitems_Command(True) '5/2014 used by port and rail
    End Sub

    Public Sub ToolStripButtonAppendsPayitems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonAppendsPayitems.Click
        ShowSelectedPayitemsWarningFlag = True 'all selected entities will appear as a pay item is selected in the list, warns when option is greyed out
        SendStringToExecute("PELTELIN_EMX_AppendsPayitems ", True, False, False)
    End Sub
    Shared Sub AppendsPayitems_Command()
        AssignsPayitems_Command(False)  '5/2014 used by port and rail
    End Sub

    ''' <summary>
    ''' Runs from the queued command. The Shared method reaches the control's state through frmMain.
    ''' Replace chooses the selection filter, and the chosen entities and the flag go to
    ''' ProcessPayItems. Afterwards the properties list is refreshed.
    ''' </summary>
    Shared Sub AssignsPayitems_Command(Optional ByVal Replace As Boolean = False)
        Try
            ' Running without a selected pay item is allowed only when drawing with checked pay
            ' items is turned on.
            If SelectedPayitem Is Nothing And Not frmMain.CheckBoxDrawWithCheckedPayItems.Checked Then
                Beep()
                ed_WriteMessage("No pay item selected to assign.")
                Exit Sub
            End If
            Dim entities As ObjectId() = Nothing 'Select existing entities
            ' Replace selects with
            ' acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa; append uses the
            ' broader acTypValArraySelectionFilter.
            If Replace Then
                entities = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, False)
            Else
                entities = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter, False)
            End If
            ' Nothing means no usable selection. The properties list is cleared so it does not go
            ' on showing a previous entity's data.
            If entities Is Nothing Then
                frmMain.ListViewProperties.Items.Clear()
                ed_WriteMessage("No eligible entities selected.")
                Exit Sub
            End If
            ProcessPayItems(doc, entities, Replace)
            frmMain.RefreshProperties(Nothing, True) 'show updated properties after command execute 3/3/2014
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripButtonRemovesPayitems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRemovesPayitems.Click
        ' This button queues the remove-all command, not RemovePayitems_Command.
        SendStringToExecute("PELTELIN_EMX_RemovesAllPayitemData ", True, False, False)
    End Sub
    ''' <summary>
    ''' Requires a selected pay item. For each picked entity it calls RemovePayItemData with three
    ''' regapp names and reports success or failure per entity, so one message is written for each
    ''' entity.
    ''' </summary>
    Shared Sub RemovePayitems_Command()
        Try
            If SelectedPayitem Is Nothing Then
                Beep()
                ed_WriteMessage("No pay item selected for removing data.")
                Exit Sub
            End If
            Dim entities As ObjectId() = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, False)
            If entities Is Nothing Then
                frmMain.ListViewProperties.Items.Clear()
                ed_WriteMessage("No eligible entities selected.")
                Exit Sub
            End If
            For Each objID As ObjectId In entities
                ' The array is rebuilt on every pass with the same three names.
                Dim RegAppName As String() = {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                If RemovePayItemData(objID, doc, RegAppName) Then 'Remove per pay item data xdata
                    ed_WriteMessage("Pay item removed from entity.")
                Else
                    ed_WriteMessage("Failed to remove pay item from entity.")
                End If
            Next
            frmMain.RefreshProperties(Nothing, True) 'show updated properties after command execute 3/3/2014
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike RemovePayitems_Command, needs no selected pay item. It calls RemoveXData on each
    ''' picked entity with the same three regapp names.
    ''' </summary>
    Shared Sub RemovesAllPayitemData_Command()
        Try
            Dim entities As ObjectId() = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, False)
            If entities Is Nothing Then
                frmMain.ListViewProperties.Items.Clear()
                ed_WriteMessage("No eligible entities selected.")
                Exit Sub
            End If
            For Each objID As ObjectId In entities 'Removes all xdata including per pay item data - in all regapps
                Dim RegAppName As String() = {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                If RemoveXData(objID, doc, RegAppName) Then 'Remove PELTELIN_ENTITY_MANAGER_APPNAME xdata
                    ed_WriteMessage("Pay item data removed from entity.")
                Else
                    ed_WriteMessage("Failed to remove pay item data from entity.")
                End If
            Next
            frmMain.RefreshProperties(Nothing, True) 'show updated properties after command execute 3/3/2014
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub


    Private Sub ToolStripButtonFillRegion1_Click(sender As Object, e As EventArgs) Handles ToolStripButtonFillRegion1.Click
        ShowSelectedPayitemsWarningFlag = True 'all selected entities will appear as a pay item is selected in the list, warns when option is greyed out
        SendStringToExecute("PELTELIN_EMX_FILL_REGION ", True, False, False)
    End Sub
    ''' <summary>
    ''' Runs from the queued fill command. When isDummyHatchCommand is set, the call only clears the
    ''' flag and returns, so exactly one invocation is skipped. Otherwise it applies the same
    ''' pay-item guard as assignment, calls UnderEMXInfluence(True), and starts the hatch command
    ''' through SendDrawCommand.
    ''' </summary>
    Shared Sub FillRegion_Command()
        If isDummyHatchCommand = True Then
            isDummyHatchCommand = False
            Exit Sub
        End If
        If SelectedPayitem Is Nothing And Not frmMain.CheckBoxDrawWithCheckedPayItems.Checked Then
            Beep()
            ed_WriteMessage("No pay item selected to assign.")
            Exit Sub
        End If
        UnderEMXInfluence(True)
        SendDrawCommand("_hatch ", "AcDbHatch")
    End Sub

    Private Sub ToolStripButtonEditPayItems_Click(sender As Object, e As EventArgs) Handles ToolStripButtonEditPayItems.Click
        SendStringToExecute("PELTELIN_EMX_EditEntityData ", True, False, False)
    End Sub
    Shared Sub EditEntityData_Command()
        ' Editing entity data goes through IdentifyEntity_Command with True.
        IdentifyEntity_Command(True)
    End Sub
    Private Sub ToolStripButtonMatchProp_Click(sender As Object, e As EventArgs) Handles ToolStripButtonMatchProp.Click
        SendStringToExecute("PELTELIN_EMX_MatchProperties ", True, False, False)
    End Sub
    ''' <summary>
    ''' Works in two phases. First it picks one source entity, reads its XData in an open-close
    ''' transaction, and makes the stored layer current. Then it picks targets and copies the source
    ''' buffer to each one.
    ''' </summary>
    Shared Sub MatchProperties_Command() 'assigns pay item data from selected entity to other entities
        Try
            Dim sourceResultBuffer As ResultBuffer = Nothing
            Dim sourceOID As ObjectId() = IdentifyEntity() 'select entity with existing payitem data
            If sourceOID Is Nothing Then Exit Sub
            ' Only the first id is used, even if the selection returned more.
            Dim transactionID As ObjectId = sourceOID(0)
            ' Comparing with Nothing tests for the default, empty ObjectId.
            If transactionID = Nothing Then Exit Sub
            Using trans As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                Try
                    'Transaction
                    sourceResultBuffer = trans.GetObject(transactionID, OpenMode.ForRead).XData
                    If sourceResultBuffer Is Nothing Then
                        Beep()
                        ed_WriteMessage("No pay item data.")
                        ' Exit Sub inside a Try still runs Finally, so the transaction is
                        ' committed on this path too.
                        Exit Sub
                    End If
                    Dim PayitemEntity As EntityAttributes = New EntityAttributes(True).LoadAttributesFromXData(sourceResultBuffer, "") 'outputs all buffer data that methods expect, regardless of modified, targets dictates if copied
                    If Not Trim(PayitemEntity.Layer) = "" Then
                        ' isCurrentPayItemLayername is updated only when SetLayerCurrent reports
                        ' success.
                        If SetLayerCurrent(PayitemEntity.Layer, True) Then isCurrentPayItemLayername = PayitemEntity.Layer 'Keep track of current working pay item layer name for entity selection speedup
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Exit Sub
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Exit Sub
                Finally
                    ' Commit sits in Finally, so it runs on every exit from the Try, including
                    ' each Exit Sub above.
                    trans.Commit()
                End Try
            End Using
            ' Target selection starts only after the source transaction has been disposed.
            Dim targetOID As ObjectId() = IdentifyEntity(True)
            If targetOID IsNot Nothing Then
                For Each targetID As ObjectId In targetOID
                    ' The whole source buffer is copied to each target. MoveEntitiesToCurrentLayer
                    ' then uses the layer made current above, or the previous current layer if
                    ' setting it failed.
                    CopyResultBufferToXData(sourceResultBuffer, targetID, doc)
                    MoveEntitiesToCurrentLayer(targetID)
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripSplitButtonLabelEntity_ButtonClick(sender As Object, e As EventArgs) Handles ToolStripSplitButtonLabelEntity.ButtonClick
        ProcessLabelEntity()
    End Sub

    ''' <summary>
    ''' With target False, the source picker uses the pay-item filter, passes True as the second
    ''' argument, and prompts for a source entity. With target True, it uses the general filter and
    ''' prompts for targets. On no selection it writes a singular or plural message and returns
    ''' Nothing, so callers only need to test for Nothing.
    ''' </summary>
    Shared Function IdentifyEntity(Optional ByVal target As Boolean = False) As ObjectId()
        Dim transactionID As ObjectId() = Nothing
        If target Then
            transactionID = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter, False, "Select Target Entities:")
        Else
            transactionID = EntityGetter.GetPeltelinEntities(acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa, True, "Select Source Entity:")
        End If
        If transactionID Is Nothing Then
            If target Then
                ed_WriteMessage("No eligible entities selected.")
            Else
                ed_WriteMessage("No eligible entity selected.")
            End If
            Return Nothing
        End If
        Return transactionID
    End Function

End Class
End Namespace
