' Handles mouse, drag, selection and context-menu events for the pay item tree, its two pay item
' lists (the full list and the text-filtered list) and the list of checked pay items. Selecting a
' list row keeps the tree in step by finding the row's original or alternate tree node through its
' EntityAttributes tag. Each selection also feeds AddSelectedLVI, which keeps a ten-slot history
' of selected rows and publishes the three newest ones and the oldest one's layer name. Context
' menus call UndockedKeepFocus(True) on opening and UndockedKeepFocus(False) on closing. Option
' Compare Text makes string comparisons here ignore case.
Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Windows.Data
Imports System.Runtime.InteropServices

Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Imports PELTELIN_CADD_Civil3D
Imports CdRtIAssyUtils2014
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports System.Reflection
Imports DrawBlockGroupToolCore
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.ComponentModel
Imports System.Linq.Expressions

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

#Region "Handlers"


    ''' <summary>
    ''' A right click only moves the tree selection to the node under the pointer, so the context
    ''' menu that opens next reads that node from SelectedNode. A left click runs the AfterSelect
    ''' handler directly for the node under the pointer, so clicking a node that is already selected
    ''' still runs the selection logic.
    ''' </summary>
    Private Sub TreeViewEntity_MouseClick(sender As Object, e As MouseEventArgs) Handles TreeViewPayitems.MouseClick
        'Handles ContextMenuStripTreeViewPayitem_Opening() because sourceControl is nothing
        If e.Button = Windows.Forms.MouseButtons.Right Then
            TreeViewPayitems.SelectedNode = TreeViewPayitems.GetNodeAt(e.X, e.Y)
        Else
            TreeViewPayitems_AfterSelect(sender, New TreeViewEventArgs(TreeViewPayitems.GetNodeAt(e.X, e.Y)))
        End If
    End Sub

    ''' <summary>
    ''' Accepts a drop as a move only when the drag carries text, which is the format produced by
    ''' the string that ItemDrag passes to DoDragDrop; for any other data the effect is not set
    ''' here.
    ''' </summary>
    Private Sub ListViewPayitems_DragEnter(sender As Object, e As DragEventArgs) Handles ListViewPayitems.DragEnter, ListViewFilteredPayitems.DragEnter

        'Don't allow drop on row at this time
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Move
        End If

    End Sub

    ''' <summary>
    ''' Starts a drag whose payload is a comma-prefixed list of row indexes, for example ",2,5" when
    ''' rows 2 and 5 qualify. In the filtered list each selected row is translated to the index of
    ''' the row its tag points to through TextFilterListViewItem. In the full list the row's own
    ''' index is used, but only for rows whose image index is above 1.
    ''' </summary>
    Private Sub ListViewPayitems_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles ListViewPayitems.ItemDrag, ListViewFilteredPayitems.ItemDrag

        Dim liv As ListView
        Dim indexes As String
        Dim index As Integer

        Try
            liv = sender
            ' Starts empty so that each index is appended with a leading comma; with no qualifying
            ' rows an empty string is dragged.
            indexes = ""
            ' Names are compared under Option Compare Text, so this test ignores case.
            If liv.Name = ListViewFilteredPayitems.Name Then
                For Each lvi As ListViewItem In liv.SelectedItems
                    index = DirectCast(lvi.Tag, EntityAttributes).TextFilterListViewItem.Index
                    indexes &= "," & index.ToString
                Next
            Else
                For Each lvi As ListViewItem In liv.SelectedItems
                    'Only ListViewItems with Image are DragDrop prospects
                    If lvi.ImageIndex > 1 Then
                        indexes &= "," & lvi.Index.ToString
                    End If
                Next
            End If
            ' Passing a String makes the data available in text format, which is what DragEnter
            ' checks for.
            DoDragDrop(indexes, DragDropEffects.All)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Track the current list view on mouse down
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ListView_MouseDown(sender As Object, e As MouseEventArgs) Handles ListViewPayitems.MouseDown, ListViewFilteredPayitems.MouseDown
        ' Records which of the two pay item lists the mouse was last pressed on.
        CurrentListView = sender
    End Sub

    ''' <summary>
    ''' Only newly selected rows are recorded; deselection is not handled here because
    ''' AddSelectedLVI rebuilds its history from the list's current SelectedItems. Rows tagged with
    ''' a TreeNode never enter the history, so the EntityAttributes cast in AddSelectedLVI does not
    ''' meet them.
    ''' </summary>
    Private Sub ListViewPayitems_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles ListViewPayitems.ItemSelectionChanged, ListViewFilteredPayitems.ItemSelectionChanged
        'Need to check if item is selected
        If e.IsSelected Then
            If e.Item.Tag.GetType Is GetType(TreeNode) Then
                'if item selected is from the TreeView from the listview
                Exit Sub
            Else
                AddSelectedLVI(e.Item) 'add the item selected from ListView to listView selected item list
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a left double click with at least one selected row counts. The first selected row is
    ''' recorded in the history before anything else, so it becomes current even when placement is
    ''' refused. When drawing with checked pay items is on, the double click only beeps, writes a
    ''' message and switches to the selected tab. Otherwise placement starts for the list's focused
    ''' item, which may differ from the first selected row.
    ''' </summary>
    Private Sub ListViewPayitems_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListViewPayitems.MouseDoubleClick, ListViewFilteredPayitems.MouseDoubleClick
        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If
        Dim listview As ListView = sender
        If listview.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        AddSelectedLVI(listview.SelectedItems(0))

        'Place Pay Item
        If CheckBoxDrawWithCheckedPayItems.Checked Then
            'If click checked item on multi select item list
            Beep()
            ed_WriteMessage("Selected Pay Items List is Active")
            TabControl1.SelectedTab = TabPageSelected
            Exit Sub
        Else
            PlacementMode(CType(sender, ListView).FocusedItem)
        End If

    End Sub

    ''' <summary>
    ''' listview_SelectedIndexChanged Event Handler
    ''' - focus treeview to the same selected item as listview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewPayitems.SelectedIndexChanged, ListViewFilteredPayitems.SelectedIndexChanged
        ' The flag is raised for the whole body and cleared at the end; both catch blocks fall
        ' through to the reset, so a logged exception does not leave it set.
        ListViewProcessing = True

        Try
            Dim listView As ListView = CType(sender, ListView)
            If listView.SelectedItems.Count > 0 Then
                ' The first selected row becomes the shared current pay item, and its second
                ' column text becomes the list's tooltip.
                SelectedPayitem = listView.SelectedItems(0) 'globe variable
                ToolTipsGeneral.SetToolTip(listView, listView.SelectedItems(0).SubItems(1).Text)
                Dim corNode As TreeNode

                ' Rows tagged with a TreeNode map to that node directly; otherwise the tag is
                ' EntityAttributes and the node is chosen from it.
                If SelectedPayitem.Tag.GetType Is GetType(TreeNode) Then
                    'List View Indent Item Tag is TreeNode (xordered or ordered)
                    'If selected item is from original list, get node from tag from selected list view item
                    '  list view item order NOT CHANGED so treeview find the corresponding node from selected list view item
                    corNode = CType(SelectedPayitem.Tag, TreeNode)
                Else    'listview item tag is payitem not treenode
                    '   item tag is payitem (not treenode) TAG PAYITEMPARENTHANDLE
                    SaveCurrentPayitemPath(SelectedPayitem)
                    Dim lvi As ListViewItem
                    ' In the full list the selected row is itself the row to inspect. A filtered
                    ' row is mapped to the row its tag points to through TextFilterListViewItem,
                    ' so the original-or-alternate test below compares against the same rows that
                    ' the tags hold.
                    If listView.Equals(ListViewPayitems) Then
                        lvi = SelectedPayitem
                    Else
                        lvi = DirectCast(SelectedPayitem.Tag, EntityAttributes).TextFilterListViewItem
                    End If

                    ' A row that equals its tag's ListViewItemOriginal leads to NodeOriginal; any
                    ' other row is treated as the alternate and leads to NodeAlternate.
                    If lvi.Equals(DirectCast(lvi.Tag, EntityAttributes).ListViewItemOriginal) Then
                        'selected item is on original list
                        'If selected item is from treeview, get node from tag from ListView
                        corNode = DirectCast(lvi.Tag, EntityAttributes).NodeOriginal
                    Else    'selected item is alternate
                        corNode = DirectCast(lvi.Tag, EntityAttributes).NodeAlternate
                    End If
                End If
                'Update TreeView from selected ListView Item
                If corNode IsNot Nothing Then
                    ' EnsureVisible expands the node's parents and scrolls to it before it is
                    ' selected, so the tree shows the row picked in the list; when no node was
                    ' found the tree is left as it was.
                    corNode.EnsureVisible()
                    TreeViewPayitems.SelectedNode = corNode
                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ListViewProcessing = False

    End Sub 'EO listView_SelectedIndexChanged


    ''' <summary>
    ''' Keeps the draw-with-checked option in step with the checked rows. With none checked it is
    ''' cleared and disabled; otherwise it is enabled, and checking a row also turns it on.
    ''' Unchecking one of several checked rows leaves its state as it is.
    ''' </summary>
    Private Sub ListViewSelectedPayitems_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles ListViewSelectedPayitems.ItemChecked

        If ListViewSelectedPayitems.CheckedItems.Count = 0 Then
            CheckBoxDrawWithCheckedPayItems.Checked = False
            CheckBoxDrawWithCheckedPayItems.Enabled = False

        Else
            CheckBoxDrawWithCheckedPayItems.Enabled = True
            If e.Item.Checked Then
                'Checked a payItem enable CheckBoxDrawWithCheckedPayItems
                CheckBoxDrawWithCheckedPayItems.Checked = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same enable rule as the ItemChecked handler whenever the selection changes, but
    ''' never turns the option on.
    ''' </summary>
    Private Sub ListViewSelectedPayitems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewSelectedPayitems.SelectedIndexChanged

        If ListViewSelectedPayitems.CheckedItems.Count = 0 Then
            'Set to uncheck to avoid error with checkbox on itemCheck event
            CheckBoxDrawWithCheckedPayItems.Checked = False
            CheckBoxDrawWithCheckedPayItems.Enabled = False

        Else
            CheckBoxDrawWithCheckedPayItems.Enabled = True
        End If

    End Sub

    Private Sub ToolStripMenuItemPavementMarkingTool_MouseHover(sender As Object, e As EventArgs) Handles ToolStripMenuItemPavementMarkingTool.MouseHover
    End Sub

    ''' <summary>
    ''' Handle treeview context menu
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ContextMenuStripTreeViewPayitem_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripTreeViewPayitem.Opening
        ' Paired with UndockedKeepFocus(False) in the Closing handler below.
        UndockedKeepFocus(True)

        Dim node As TreeNode = TreeViewPayitems.SelectedNode

        If node IsNot Nothing Then
            ' Expand is offered only for a collapsed node that has children, and Collapse only for
            ' an expanded node. With no selected node both stay off, so the Expand Selected and
            ' Collapse Selected click handlers are not reached without a node.
            ExpandSelectedToolStripMenuItem.Enabled = Not node.IsExpanded And node.Nodes.Count > 0
            CollapseSelectedToolStripMenuItem.Enabled = node.IsExpanded
        Else
            ExpandSelectedToolStripMenuItem.Enabled = False
            CollapseSelectedToolStripMenuItem.Enabled = False
        End If
        CollapseToComponentsToolStripMenuItem.Enabled = False

        ' Collapse to Components is offered as soon as any top-level node is expanded; deeper
        ' nodes are not checked. The loop reuses the node variable, which is no longer needed
        ' after the checks above.
        For Each node In TreeViewPayitems.Nodes
            If node.IsExpanded Then
                CollapseToComponentsToolStripMenuItem.Enabled = True
                Exit For
            End If
        Next

    End Sub

    Private Sub ContextMenuStripTreeViewPayitem_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles ContextMenuStripTreeViewPayitem.Closing
        'Handle undock
        UndockedKeepFocus(False)

    End Sub

    Private Sub ExpandAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExpandAllToolStripMenuItem.Click
        TreeViewPayitems.ExpandAll()
    End Sub

    Private Sub CollapseToComponentsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CollapseToComponentsToolStripMenuItem.Click
        For Each node As TreeNode In TreeViewPayitems.Nodes
            ' Passing False also collapses each node's descendants, so reopening a top-level node
            ' shows only its direct children.
            node.Collapse(False)
        Next
    End Sub

    Private Sub ExpandSelectedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExpandSelectedToolStripMenuItem.Click
        ' Expands the whole subtree under the selected node, not just one level.
        TreeViewPayitems.SelectedNode.ExpandAll()
    End Sub

    Private Sub CollapseSelectedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CollapseSelectedToolStripMenuItem.Click
        ' Passing False collapses the selected node together with its descendants.
        TreeViewPayitems.SelectedNode.Collapse(False)
    End Sub

    Private Sub ToolStripMenuItemAddFavorites_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAddFavorites.Click
        If TreeViewPayitems.SelectedNode Is Nothing Then Exit Sub

        ' AddToFavorites reports success as a Boolean; the message is written only when it returns
        ' True.
        If AddToFavorites(TreeViewPayitems.SelectedNode, Nothing) Then ed_WriteMessage("Selected Category added to favorites list.")
    End Sub

    Private Sub ToolStripMenuItemSelect_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSelect.Click
        SelectPayItems() 'payItemIndentListView "displayed items" only
    End Sub

    Public Function FocusedItem() As ListViewItem
        ' The full list is used whenever it is visible; otherwise the filtered list is used, even
        ' if that one is hidden too.
        If ListViewPayitems.Visible Then
            Return ListViewPayitems.FocusedItem
        Else
            Return ListViewFilteredPayitems.FocusedItem
        End If
    End Function


    ''' <summary>
    ''' Handle ListView undock
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ContextMenuStripListViewPayitem_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles ContextMenuStripListViewPayitem.Closing
        'Handle undock
        UndockedKeepFocus(False)
    End Sub

    ''' <summary>
    ''' Rebuilds the list menu on every opening. All entries are first made visible and enabled,
    ''' then later steps hide or disable them in order, so a later step overrides an earlier one,
    ''' and the checked-list step at the end overrides all the others. The source control is the
    ''' list the menu was opened on; any error is only logged.
    ''' </summary>
    Private Sub ContextMenuStripListViewPayitem_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripListViewPayitem.Opening
        Try
            UndockedKeepFocus(True)
            '*Enable or Disable items according to selected item or selected list view has focus
            Dim listview As ListView = CType(CType(sender, ContextMenuStrip).SourceControl, ListView)
            Dim multi As Boolean = listview.SelectedItems.Count > 1

            'reset MenuItemInsert, MenuItemDelete, and MenuItemAlternate button
            'ContextMenuStripListViewPayitem Show all if not visible and enable all
            For Each tsItem As ToolStripItem In ContextMenuStripListViewPayitem.Items
                tsItem.Visible = True
                tsItem.Enabled = True
            Next

            ' Insert, Delete and Alternate start disabled and are enabled below only when their
            ' conditions hold.
            ToolStripMenuItemInsert.Enabled = False
            ToolStripMenuItemDelete.Enabled = False
            ToolStripMenuItemAlternate.Enabled = False
            ToolStripMenuItemSelectedPayItemsListActive.Visible = False
            ToolStripSeparatorSelectedPayItemsListisActive.Visible = False
            ToolStripMenuItemPlaceBlockGroup.Visible = False
            'resetting the visiblity in Item opening function

            'Place Line with XDATA menu - default
            ToolStripMenuItemPlacementMode.Text = "P&lace Polyline with XData"
            ' This default wording applies to a row that has a compute method and no block name;
            ' it is changed below for design-only rows and block rows.
            ToolStripMenuItemPlacementMode.ToolTipText = "Create design objects with selected pay item(s) XData"
            ToolStripMenuItemPlacementMode.Image = My.Resources.Line

            Dim selectedItem As ListViewItem = listview.FocusedItem
            Dim design_only As Boolean = False
            If selectedItem IsNot Nothing Then
                ' TryCast gives Nothing for rows whose tag is not EntityAttributes, such as
                ' tree-node rows, and that skips every compute-method and alternate rule below.
                Dim eattributes As EntityAttributes = TryCast(selectedItem.Tag, EntityAttributes)
                'reset ToolStripMenuItemPavementMarkingTool.Visible = False
                ToolStripMenuItemPavementMarkingTool.Visible = False
                ToolStripMenuItemAssignPayitemToArea.Visible = False
                If eattributes IsNot Nothing Then
                    'Assign selected pay item if in compute list
                    If Trim(eattributes.ComputeMethod) = "" Then
                        ' A blank compute method marks the pay item as design only, which also
                        ' selects the design-only block wording further down.
                        design_only = True
                        ToolStripMenuItemPlacementMode.Text = "P&lace Polyline Only"
                        ToolStripMenuItemPlacementMode.ToolTipText = "Create Polyline with design only XData."
                    End If

                    ' The unit code is the text before the first "=": a method of "SY", or one
                    ' starting "SY=", gives "SY" and shows Assign To Area, while "LF" shows the
                    ' marking tool. A blank method gives "", which matches no case, and codes in
                    ' the remaining cases change nothing.
                    Dim UomCompKey() As String = Split(eattributes.ComputeMethod, "=")
                    Select Case Trim(UomCompKey(0)).ToUpper
                        Case "SF", "SY", "AC" 'area method
                            ToolStripMenuItemAssignPayitemToArea.Visible = True
                        Case "LF", "NM", "GM", "GM2", "LFSS", "GK", "XGK", "M", "M1", "NK", "PM"
                            'MarkingTool
                            ToolStripMenuItemPavementMarkingTool.Visible = True
                        Case "TN", "LB" 'lump sum

                        Case "AS", "EA", "ED", "LS", "HR", "DA" 'DA: Diameter Inches
                        Case "CY", "CYE", "CF", "GA" 'GA: Gallon

                        Case "LO" 'LOT
                        Case "LU" 'LUMP SUM 
                        Case "MB" 'Manhole
                        Case "MH" 'Manhole

                        Case "PI"
                        Case "PM"
                        Case "PW" 'WATTS
                    End Select
                End If

                ' When the third column is blank, the marking tool, its separator and Set Layer
                ' Only are hidden, even if the unit code above showed the marking tool.
                If selectedItem.SubItems.Count > 2 Then
                    'PayItem Selected
                    'If payitem has compute method then show/enable
                    If selectedItem.SubItems(2).Text = "" Then
                        ToolStripMenuItemPavementMarkingTool.Visible = False
                        ToolStripSeparatorPlacement.Visible = False
                        ToolStripMenuItemSetLayerOnly.Visible = False
                    End If
                End If

                ' A non-empty fourth column is used as a block name. The block group entry
                ' appears, the placement entry switches to block insertion with wording that
                ' depends on design_only, and the marking tool is hidden.
                If selectedItem.SubItems.Count > 3 Then
                    'Update place blcok menu 
                    If selectedItem.SubItems(3).Text <> "" Then
                        ToolStripMenuItemPlaceBlockGroup.Visible = True

                        If design_only = False Then
                            ToolStripMenuItemPlacementMode.Text = "Insert &Block " & selectedItem.SubItems(3).Text & " with pay item XData."
                        Else
                            ToolStripMenuItemPlacementMode.Text = "Insert &Block " & selectedItem.SubItems(3).Text & " with design XData only."
                        End If
                        ToolStripMenuItemPlacementMode.Image = My.Resources.InsertBlock
                        ToolStripMenuItemPavementMarkingTool.Visible = False
                    End If
                End If
                If eattributes IsNot Nothing Then
                    ' Alternate is enabled only for a single selection whose tag holds an
                    ' alternate row; its click handler relies on the tag to switch between the two
                    ' rows.
                    If listview.SelectedItems.Count = 1 Then
                        If eattributes.ListViewItemAlternate IsNot Nothing Then
                            ToolStripMenuItemAlternate.Enabled = True
                        End If
                    End If
                End If
            End If

            ' Lists recognised by isPayItem get Insert and Delete when they are visible. For any
            ' other list every entry is hidden and then the second Add Favorites entry is shown,
            ' although later steps may show some entries again.
            If isPayItem(listview) Then
                If listview.Visible Then
                    'Enable delete/insert menu
                    ToolStripMenuItemInsert.Enabled = True
                    ToolStripMenuItemDelete.Enabled = True
                End If
            Else
                'if listview is not payitem list
                'disable the menu items Ignore
                For Each tsItem As ToolStripItem In ContextMenuStripListViewPayitem.Items
                    tsItem.Visible = False
                Next
                'Add favorites menu button
                ToolStripMenuItemAddFavorites2.Visible = True
            End If

            'Export
            If ListViewFilteredPayitems.Visible Then
                ' With the filtered list visible, Export appears only when that list has rows, and
                ' Delete, Insert and Alternate are hidden. Otherwise Export is hidden, and those
                ' entries and their separators are shown again.
                ToolStripMenuItemExport.Visible = ListViewFilteredPayitems.Items.Count > 0
                'Export is only allow for all items. Not selected items, as the text filter panel is not there
                ToolStripMenuItemDelete.Visible = False
                ToolStripMenuItemInsert.Visible = False
                'Disable alternate pay item for filtered listview
                ToolStripMenuItemAlternate.Visible = False
                ToolStripSeparatorAlternate.Visible = False
            Else
                ToolStripMenuItemExport.Visible = False
                ToolStripMenuItemDelete.Visible = True
                ToolStripMenuItemInsert.Visible = True
                ToolStripMenuItemAlternate.Visible = True
                ToolStripSeparatorAlternate.Visible = True
                ToolStripSeparatorExport.Visible = True


            End If

            ' With more than one row selected, the entries that act on a single row are hidden.
            If multi Then
                'Hide some of the menu for multi select
                ToolStripMenuItemSetLayerOnly.Visible = False
                ToolStripMenuItemRemovePayItemFromEntities.Visible = False

                ToolStripMenuItemAlternate.Visible = False
                ToolStripMenuItemEdit.Visible = False
                ToolStripSeparatorAlternate.Visible = False

                If ListViewFilteredPayitems.Visible Then
                    ToolStripSeparatorExport.Visible = False
                End If
            End If


            ' Drawing with checked pay items overrides everything above: a notice entry is shown
            ' and the placement and assignment entries are hidden, matching the double-click
            ' handler, which refuses placement in this mode.
            If CheckBoxDrawWithCheckedPayItems.Checked Then
                ToolStripMenuItemSelectedPayItemsListActive.Visible = True
                ToolStripMenuItemSelectedPayItemsListActive.Enabled = True
                ToolStripSeparatorSelectedPayItemsListisActive.Visible = True

                ToolStripMenuItemPlacementMode.Visible = False
                ToolStripMenuItemPavementMarkingTool.Visible = False
                ToolStripMenuItemPlaceBlockGroup.Visible = False
                ToolStripSeparatorPlacement.Visible = False

                ToolStripMenuItemAssignPayitem.Visible = False
                ToolStripMenuItemAssignPayitemToArea.Visible = False
                ToolStripMenuItemRemovePayItemFromEntities.Visible = False
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripMenuItemPlacementMode_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemPlacementMode.Click
        ' FocusedItem picks the focused row of whichever pay item list is visible.
        PlacementMode(FocusedItem())
    End Sub

    ''' <summary>
    ''' Swaps between a pay item's original and alternate rows. When the focused row is its tag's
    ''' original, the alternate node and row are chosen; otherwise the original ones are. The tree
    ''' node is selected, and the new row is scrolled into view and selected, which raises the
    ''' list's selection events again.
    ''' </summary>
    Private Sub ToolStripMenuItemOriginalListViewItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAlternate.Click
        Try
            Dim listview As ListView = getVisiblePayitemListview()
            'Check to see if selected listviewitem has been ordered
            Dim selectedItem As ListViewItem = listview.FocusedItem
            Dim lviNew As ListViewItem
            Dim nodeNew As TreeNode
            If selectedItem.Equals(DirectCast(selectedItem.Tag, EntityAttributes).ListViewItemOriginal) Then
                '*Current selected item is original payitem
                nodeNew = DirectCast(selectedItem.Tag, EntityAttributes).NodeAlternate
                lviNew = DirectCast(selectedItem.Tag, EntityAttributes).ListViewItemAlternate
            Else
                '*Current selected item is alternate payitem
                nodeNew = DirectCast(selectedItem.Tag, EntityAttributes).NodeOriginal
                lviNew = DirectCast(selectedItem.Tag, EntityAttributes).ListViewItemOriginal
            End If
            TreeViewPayitems.SelectedNode = nodeNew
            ' Clearing first leaves the new row as the only selected row.
            listview.SelectedItems.Clear()
            lviNew.EnsureVisible()
            lviNew.Selected = True

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Keep track of the most recently selected list view items
    ''' </summary>
    ''' <param name="lvi"></param>
    Private Sub AddSelectedLVI(lvi As ListViewItem)
        Try
            Dim listView As ListView = lvi.ListView
            ' Selection is kept in one list at a time by clearing the other list's selection
            ' first.
            If listView Is ListViewPayitems Then
                ListViewFilteredPayitems.SelectedItems.Clear()
            Else
                ListViewPayitems.SelectedItems.Clear()
            End If

            Dim tempLVIs() As ListViewItem
            Dim index As Integer
            Dim firstFound As Boolean

            ' selectedLVIs1 is a ten-slot history with the newest row in slot 9. Switching lists
            ' discards the history; staying on the same list shifts it down one slot and drops
            ' slot 0.
            If LastListView IsNot listView Then
                'New list view, start over
                LastListView = listView
                For i As Integer = 0 To 9
                    selectedLVIs1(i) = Nothing
                Next
            Else
                'Shift the saved items
                For i As Integer = 0 To 8
                    selectedLVIs1(i) = selectedLVIs1(i + 1)
                Next
            End If
            selectedLVIs1(9) = lvi

            tempLVIs = New ListViewItem(MAXSAVED - 1) {}
            For i As Integer = 0 To 8
                tempLVIs(i) = Nothing
            Next

            'Keep only the items still selected, without duplicates
            index = 9
            ' Walking from slot 9 down to 0, each row that is still selected and not yet taken is
            ' packed into the next slot, counting down from 9, while the history is emptied. For
            ' example, with A, B, C, D in slots 6 to 9 and B since deselected, D goes to 9, C to 8
            ' and A to 7. Selecting C again after A, B, C gives C twice, and the repeat is
            ' skipped.
            For i As Integer = 9 To 0 Step -1
                If selectedLVIs1(i) IsNot Nothing AndAlso listView.SelectedItems.Contains(selectedLVIs1(i)) Then
                    If Not tempLVIs.Contains(selectedLVIs1(i)) Then
                        tempLVIs(index) = selectedLVIs1(i)
                        index -= 1
                    End If
                End If
                selectedLVIs1(i) = Nothing
            Next

            ' The lowest filled slot holds the oldest row still selected, and its layer becomes
            ' isCurrentPayItemLayername; the copy back stores the packed order as the new history.
            firstFound = True
            For i As Integer = 0 To 9
                If firstFound Then
                    If tempLVIs(i) IsNot Nothing Then
                        Dim layerName As String = DirectCast(tempLVIs(i).Tag, EntityAttributes).Layer
                        isCurrentPayItemLayername = layerName
                        firstFound = False
                    End If
                End If
                selectedLVIs1(i) = tempLVIs(i)
            Next

            ' selectedLVIs receives the three newest rows, oldest first; slots stay Nothing when
            ' fewer than three rows are selected.
            selectedLVIs(0) = selectedLVIs1(7)
            selectedLVIs(1) = selectedLVIs1(8)
            selectedLVIs(2) = selectedLVIs1(9)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
