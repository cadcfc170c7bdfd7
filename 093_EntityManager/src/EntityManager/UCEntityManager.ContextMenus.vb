' Builds and handles the context menus for the pay item tree view and the two pay item list views,
' the full list and the filtered list. The Opening handlers rebuild the menu each time from the
' focused list item's EntityAttributes tag, its layer and block columns, how many items are
' selected, which list is visible and whether the draw-with-checked-pay-items box is ticked. The
' click handlers pass the chosen pay items to placement mode, to a block group form, to a pavement
' marking window or to AutoCAD commands. AddSelectedLVI keeps a ten-slot selection history and
' copies its newest three entries into selectedLVIs, which the block group and pavement marking
' handlers read. Each Opening handler calls UndockedKeepFocus(True) and the matching Closing
' handler calls UndockedKeepFocus(False), so the two calls stay paired.
Option Compare Text

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.IO
Imports System.IO.Path
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports PELTELIN.CADD.Civil3D
Imports PELTELIN.CADD.Civil3D.ACAD
Imports PELTELIN.CADD.Civil3D.Commands
Imports PELTELIN.CADD.Standards
Imports System.ComponentModel
Imports System.Globalization.CultureInfo

Imports System.Windows.Forms

Imports PayItemDataBase.Payitem

Imports DrawBlockGroupTool.DataObject
Imports DrawBlockGroupTool
Imports System.Text.RegularExpressions

Imports Autodesk.AutoCAD.Geometry


Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Enables Expand Selected only for a selected node that is collapsed and has children, and
    ''' Collapse Selected only for an expanded one. With no selection, both are disabled, which is
    ''' what keeps the click handlers below from seeing a null SelectedNode.
    ''' </summary>
    Private Sub ContextMenuStripTreeViewPayitem_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripTreeViewPayitem.Opening
        UndockedKeepFocus(True)
        Dim n As TreeNode
        n = Me.TreeViewPayitems.SelectedNode
        If n Is Nothing Then
            Me.ExpandSelectedToolStripMenuItem.Enabled = False
            Me.CollapseSelectedToolStripMenuItem.Enabled = False
        Else
            ' Example: a collapsed node with three children enables Expand Selected, while a
            ' collapsed leaf with zero children leaves it disabled.
            Me.ExpandSelectedToolStripMenuItem.Enabled = (Not n.IsExpanded) And (n.Nodes.Count > 0)
            Me.CollapseSelectedToolStripMenuItem.Enabled = n.IsExpanded
        End If

        ' Collapse To Components starts disabled and is enabled by the first expanded root node
        ' found; Exit For stops there because one is enough. Only root nodes are checked, not
        ' deeper levels, and the loop reuses n after the selected node has been read.
        Me.CollapseToComponentsToolStripMenuItem.Enabled = False
        For Each n In Me.TreeViewPayitems.Nodes
            If n.IsExpanded Then
                Me.CollapseToComponentsToolStripMenuItem.Enabled = True

                Exit For
            End If
        Next
    End Sub
    Private Sub ContextMenuStripTreeViewPayitem_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles ContextMenuStripTreeViewPayitem.Closing
        UndockedKeepFocus(False)
    End Sub


    Private Sub ExpandAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExpandAllToolStripMenuItem.Click
        Me.TreeViewPayitems.ExpandAll()
    End Sub

    Private Sub CollapseToComponentsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CollapseToComponentsToolStripMenuItem.Click
        ' Collapse(False) also collapses every child, so expanding a root node again shows only
        ' its direct components.
        For Each n As TreeNode In Me.TreeViewPayitems.Nodes
            n.Collapse(False)
        Next
    End Sub

    Private Sub ExpandSelectedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExpandSelectedToolStripMenuItem.Click
        ' SelectedNode is not checked here because the Opening handler disables this item when no
        ' node is selected; ExpandAll opens the whole subtree below it.
        Me.TreeViewPayitems.SelectedNode.ExpandAll()
    End Sub

    Private Sub CollapseSelectedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CollapseSelectedToolStripMenuItem.Click
        Me.TreeViewPayitems.SelectedNode.Collapse(False)
    End Sub

#Region "TreeView Item Manipulation"


    Private Sub ToolStripMenuItemAddFavorites_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAddFavorites.Click
        'Favorites are a TreeNodes in the Treeview payitems
        If TreeViewPayitems.SelectedNode Is Nothing Then Return
        Dim tn As TreeNode = TreeViewPayitems.SelectedNode
        ' The message is written only when AddToFavorites returns True; the second argument is
        ' passed as Nothing.
        If AddToFavorites(tn, Nothing) Then
            ed_WriteMessage("Selected Category added to favorites list.")
        End If
    End Sub

    Private Sub ToolStripMenuItemSelect_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSelect.Click
        SelectPayItems()
    End Sub

#End Region


    ''' <summary>
    ''' Returns the focused item of whichever list is visible, and the full list wins if both are
    ''' visible. If neither list is visible, the filtered list's focused item, possibly Nothing, is
    ''' returned.
    ''' </summary>
    Public Function FocusedItem() As ListViewItem
        If ListViewPayitems.Visible Then
            Return ListViewPayitems.FocusedItem
        End If
        Return ListViewFilteredPayitems.FocusedItem
    End Function

    Private Sub ContextMenuStripListViewPayitem_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles ContextMenuStripListViewPayitem.Closing
        UndockedKeepFocus(False)
    End Sub

    Private Sub ContextMenuStripListViewPayitem_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripListViewPayitem.Opening
        '<EhHeader>
        Try
            '</EhHeader>
            UndockedKeepFocus(True)
            ' SourceControl is the list view that the menu was opened over, so one menu serves
            ' both lists. A non-ListView source makes the cast throw, and the Catch below logs it.
            Dim lv As ListView = CType(CType(sender, ContextMenuStrip).SourceControl, ListView)
            Dim blnSelectedItemsGT1 As Boolean = lv.SelectedItems.Count > 1

            ' Everything is reset to visible and enabled first because the state set by the
            ' previous opening stays on the items; the steps below then hide or disable entries.
            For Each s As ToolStripItem In ContextMenuStripListViewPayitem.Items
                s.Visible = True
                s.Enabled = True
            Next

            'Keep all these disabled until after specific code below activates them
            ToolStripMenuItemInsert.Enabled = False
            ToolStripMenuItemDelete.Enabled = False
            ToolStripMenuItemAlternate.Enabled = False

            ToolStripMenuItemSelectedPayItemsListActive.Visible = False
            ToolStripSeparatorSelectedPayItemsListisActive.Visible = False
            ToolStripMenuItemPlaceBlockGroup.Visible = False
            'Add various menu items as if an entity is involved in some way
            'For example enable Polyline insertion if the selected pay item has a pavement marking code
            'Turn it off otherwise.
            ToolStripMenuItemPlacementMode.Text = "P&lace Polyline with XData"
            ToolStripMenuItemPlacementMode.ToolTipText = "Create design objects with selected pay item(s) XData"
            ToolStripMenuItemPlacementMode.Image = My.Resources.Line

            Dim lvi As ListViewItem = lv.FocusedItem
            Dim pmMissing As Boolean = False ' this is used to opt for a polyline only so as not to be given design objects with XData.
            If Not lvi Is Nothing Then
                Dim ea As EntityAttributes = TryCast(lvi.Tag, EntityAttributes)
                ToolStripMenuItemPavementMarkingTool.Visible = False
                ToolStripMenuItemAssignPayitemToArea.Visible = False

                If Not ea Is Nothing Then
                    ' A blank compute method sets pmMissing, which switches the captions to the
                    ' design-XData-only wording here and in the block branch below.
                    If Trim(ea.ComputeMethod) = "" Then
                        pmMissing = True
                        ToolStripMenuItemPlacementMode.Text = "P&lace Polyline Only"
                        ToolStripMenuItemPlacementMode.ToolTipText = "Create Polyline with design only XData."
                    End If
                    ' The code is the trimmed, uppercased text before the first "=". For example,
                    ' " lf = 12" gives "LF", and a value without "=" is used whole. A blank
                    ' compute method gives "" and matches no case.
                    Dim sPmCode As String = Trim(Split(ea.ComputeMethod, "=", , CompareMethod.Text)(0)).ToUpper
                    ' Area units show Assign To Area and linear or marking units show the Pavement
                    ' Marking tool. The third group changes nothing, so both stay hidden. "PM" is
                    ' listed twice, and Select Case takes the first matching case, so "PM" shows
                    ' the Pavement Marking tool.
                    Select Case sPmCode
                        Case "SF", "SY", "AC"
                            ToolStripMenuItemAssignPayitemToArea.Visible = True
                        Case "LF", "NM", "GM", "GM2", "LFSS", "GK", "XGK", "M", "M1", "NK", "PM"
                            ToolStripMenuItemPavementMarkingTool.Visible = True
                        Case "TN", "LB", "AS", "EA", "ED", "LS", "HR", "DA", "CY", "CYE", "CF", "GA", _
                            "LO", "LU", "MB", "MH", "PI", "PM", "PW"
                    End Select
                End If
                ' The column at index 2 holds the layer, and the Count check stops a short row
                ' from throwing on the index.
                If lvi.SubItems.Count > 2 AndAlso lvi.SubItems(2).Text = "" Then
                    'disable polyline creation ability if pinv sheet does not have a layer set for this pay item.
                    ToolStripMenuItemPavementMarkingTool.Visible = False
                    ToolStripSeparatorPlacement.Visible = False
                    ToolStripMenuItemSetLayerOnly.Visible = False
                End If
                ' A block name in the column at index 3 turns placement into block insertion.
                ' Because this runs after the compute-code switch, it hides the Pavement Marking
                ' tool even if the code had shown it.
                If lvi.SubItems.Count > 3 AndAlso lvi.SubItems(3).Text <> "" Then
                    ToolStripMenuItemPlaceBlockGroup.Visible = True
                    If Not pmMissing Then
                        ToolStripMenuItemPlacementMode.Text = "Insert &Block " & lvi.SubItems(3).Text & " with pay item XData."
                    Else
                        ToolStripMenuItemPlacementMode.Text = "Insert &Block " & lvi.SubItems(3).Text & " with design XData only."
                    End If
                    ToolStripMenuItemPlacementMode.Image = My.Resources.InsertBlock
                    ToolStripMenuItemPavementMarkingTool.Visible = False
                End If
                ' The Alternate toggle is enabled only when exactly one item is selected and that
                ' item's attributes link to an alternate list item.
                If Not ea Is Nothing AndAlso lv.SelectedItems.Count = 1 AndAlso
                    Not ea.ListViewItemAlternate Is Nothing Then ToolStripMenuItemAlternate.Enabled = True
            End If

            ' For a list that isPayItem rejects, every entry is hidden except Add Favorites 2.
            ' Insert and Delete are enabled only when the list is also visible.
            If isPayItem(lv) Then
                'Allow functions that insert pay items to everything but Item sheets.
                If lv.Visible Then
                    ToolStripMenuItemInsert.Enabled = True
                    ToolStripMenuItemDelete.Enabled = True
                End If
            Else
                For Each tsi As ToolStripItem In ContextMenuStripListViewPayitem.Items
                    tsi.Visible = False
                Next
                ToolStripMenuItemAddFavorites2.Visible = True
            End If


            ' The filtered list offers Export only when it has rows and hides the editing entries.
            ' The full list does the reverse.
            If ListViewFilteredPayitems.Visible Then
                ToolStripMenuItemExport.Visible = ListViewFilteredPayitems.Items.Count > 0
                ToolStripMenuItemDelete.Visible = False
                ToolStripMenuItemInsert.Visible = False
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

            ' With more than one item selected, the single-item actions (edit, set layer, remove,
            ' alternate) are hidden.
            If blnSelectedItemsGT1 Then
                'Disable Edit and some other context menu features
                ToolStripMenuItemSetLayerOnly.Visible = False
                ToolStripMenuItemRemovePayItemFromEntities.Visible = False
                ToolStripMenuItemAlternate.Visible = False
                ToolStripMenuItemEdit.Visible = False
                ToolStripSeparatorAlternate.Visible = False
                If ListViewFilteredPayitems.Visible Then
                    ToolStripSeparatorExport.Visible = False
                End If
            End If

            ' This check runs last, so in draw-with-checked-pay-items mode it overrides every
            ' earlier choice. The menu then offers the selected-list entry and none of the
            ' placement or assignment actions.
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
            '<EhFooter>
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Both catches only log the error, so the menu still opens with whatever state was
            ' reached before the exception.
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        End Try
        '</EhFooter>
    End Sub

    Private Sub ToolStripMenuItemPlacementMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemPlacementMode.Click
        ' Placement works on the focused item of the visible list, not on the selection history.
        PlacementMode(FocusedItem())
    End Sub

    ''' <summary>
    ''' Each EntityAttributes tag links an original tree node and list item to an alternate pair. If
    ''' the focused item is the original, this jumps to the alternate, and otherwise it jumps to the
    ''' original. The tree node is selected first, then the list selection is cleared, so only the
    ''' target item ends up selected and scrolled into view.
    ''' </summary>
    Private Sub ToolStripMenuItemOriginalListViewItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAlternate.Click
        '<EhHeader>
        Try
            '</EhHeader>
            Dim lv As ListView = getVisiblePayitemListview()
            'Pull out original or Alternate
            ' The tag matches a ListViewItem Object which has
            ' Original TreeNode, Original ListViewItem Alternate TreeNode, and Alternate ListViewItem
            Dim lvi As ListViewItem = lv.FocusedItem
            ' The Opening handler enables this entry only when ListViewItemAlternate is set. A
            ' missing focused item or a tag of another type throws here, and the Catch logs it.
            Dim lviTag As EntityAttributes = CType(lvi.Tag, EntityAttributes)
            Dim nSelect As TreeNode
            Dim lviSelect As ListViewItem
            'Does the focused item resemble the original?
            If lvi.Equals(lviTag.ListViewItemOriginal) Then
                'Item is the original. Change it to the alternate
                nSelect = lviTag.NodeAlternate
                lviSelect = lviTag.ListViewItemAlternate
            Else
                nSelect = lviTag.NodeOriginal
                lviSelect = lviTag.ListViewItemOriginal
            End If
            TreeViewPayitems.SelectedNode = nSelect
            lv.SelectedItems.Clear()
            lviSelect.EnsureVisible()
            lviSelect.Selected = True
            '<EhFooter>
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        End Try
        '</EhFooter>
    End Sub


    ''' <summary>
    ''' Keeps a ten-slot history of clicked items with the newest at index 9, and copies the last
    ''' three slots into selectedLVIs. Example: when A and B are in slots 8 and 9 and C is added,
    ''' the shift gives A at 7, B at 8 and C at 9, so selectedLVIs becomes A, B, C. If A was
    ''' deselected, selectedLVIs becomes Nothing, B, C. Indices 0 to 9 are used directly, so
    ''' MAXSAVED must be at least 10.
    ''' </summary>
    Private Sub AddSelectedLVI(ByVal lvi As ListViewItem)
        '<EhHeader>
        Try
            '</EhHeader>
            Dim lv As ListView = lvi.ListView

            ' Only one list keeps a selection, so the other list's selection is cleared.
            If lv Is ListViewPayitems Then
                ListViewFilteredPayitems.SelectedItems.Clear()
            Else
                ListViewPayitems.SelectedItems.Clear()
            End If
            ' Switching lists is detected by reference, and it wipes the whole history so items
            ' from the two lists never mix.
            If LastListView IsNot lv Then
                LastListView = lv
                'Clear all entries when the list view changes
                For c As Integer = 0 To 9
                    selectedLVIs1(c) = Nothing
                Next
            Else
                ' l is always 0, so each slot takes its right neighbour and the oldest entry in
                ' slot 0 is dropped.
                Dim l As Integer = 0
                'shift last items about to clear the last entry down the array
                For c As Integer = l To 8
                    selectedLVIs1(c) = selectedLVIs1(c + 1)
                Next
            End If
            ' The new item always lands in slot 9 as the newest entry.
            selectedLVIs1(9) = lvi

            Dim selectedLVIs2(MAXSAVED - 1) As ListViewItem
            'Clear selected lvis2 entries.
            For c As Integer = 0 To 8
                selectedLVIs2(c) = Nothing
            Next
            'Count in reverse for the selectedLVIs2() This will removed earliest instances of selected items
            Dim is2 As Integer = 9
            ' Walking from newest to oldest, only entries still selected in the list are kept, and
            ' each is packed toward the top of selectedLVIs2. An item seen twice keeps only its
            ' newest position. For example, re-clicking B in B, C, B leaves C at 8 and B at 9.
            For is1 As Integer = 9 To 0 Step -1

                Dim l As ListViewItem = selectedLVIs1(is1)
                If selectedLVIs1(is1) IsNot Nothing AndAlso
                    lv.SelectedItems.Contains(selectedLVIs1(is1)) AndAlso
                    Not selectedLVIs2.Contains(selectedLVIs1(is1)) Then
                    'Only add if LVI still selected in list view.
                    selectedLVIs2(is2) = selectedLVIs1(is1)
                    is2 -= 1
                End If
                selectedLVIs1(is1) = Nothing
            Next
            ' The first non-empty slot counting up from 0 is the oldest surviving selection, and
            ' its layer becomes isCurrentPayItemLayername.
            Dim bFirstFound As Boolean = True

            'load value back into original array
            For i As Integer = 0 To 9
                If bFirstFound AndAlso selectedLVIs2(i) IsNot Nothing Then
                    isCurrentPayItemLayername = CType(selectedLVIs2(i).Tag, EntityAttributes).Layer
                    bFirstFound = False
                End If
                selectedLVIs1(i) = selectedLVIs2(i)
            Next
            ' selectedLVIs(2) is the newest item, (1) the one before it and (0) the oldest; any of
            ' them can be Nothing.
            selectedLVIs(0) = selectedLVIs1(7)
            selectedLVIs(1) = selectedLVIs1(8)
            selectedLVIs(2) = selectedLVIs1(9)
            '<EhFooter>
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        End Try
        '</EhFooter>
    End Sub

    ''' <summary>
    ''' Builds up to three block groups from the newest selected items and opens them in a
    ''' DrawBlockGroupForm. Each selected item's original tree node tag holds the collection of list
    ''' items that make up its group.
    ''' </summary>
    Private Sub ToolStripMenuItemPlaceBlockGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemPlaceBlockGroup.Click

        SendCancel_Command(2)
        '<EhHeader>
        Try
            '</EhHeader>
            Dim lv As ListView = getVisiblePayitemListview()

            Dim blockArray(2) As Blocks
            Dim payItemArray(2) As PayItemDataBase.Payitem
            Dim pointLayerNames(2) As String

            If lv.SelectedItems.Count > 0 Then
                cObjectName = EM.ExternalProcessing.ToString()
                Dim lvicount As Integer = (lv.SelectedItems.Count) - 1
                ' The count is capped at three items, so lvicount ranges from 0 to 2.
                If lvicount > 2 Then lvicount = 2
                Dim selectedLVI As Collection
                Dim j As Integer = 0
                ' ListViewItem array last item is the clicked lvi

                Select Case lvicount
                    ' With a single selection, that item is written into selectedLVIs(2) directly
                    ' instead of coming from the history. j is the first history slot to read, so
                    ' the loop always ends at slot 2. Example: two selected items give lvicount 1
                    ' and j 1, and the loop reads slots 1 and 2 into array index 0 and 1.
                    Case 0
                        selectedLVIs(2) = lv.SelectedItems(0)
                        j = 2
                    Case 1
                        j = 1
                    Case 2
                        j = 0
                End Select
                Dim selectedLVI_index As Integer = 0
                For i As Integer = j To (lvicount) + j
                    payItemArray(selectedLVI_index) = LoadPayItem(CType(selectedLVIs(i).Tag, EntityAttributes))

                    isCurrentPayItemLayername = CType(selectedLVIs(i).Tag, EntityAttributes).Layer

                    ' Each item's layer is checked in turn. If isPayItemLayerSet returns False,
                    ' the whole command ends and no form is shown.
                    If Not isPayItemLayerSet(False) Then
                        Exit Sub
                    End If


                    'Block Group
                    If selectedLVIs(i).SubItems.Count > 3 Then
                        Dim sBlockNameInsert As String = Trim(selectedLVIs(i).SubItems(3).Text)

                        If Not sBlockNameInsert = "" Then

                            pointLayerNames(selectedLVI_index) = sBlockNameInsert

                            Dim ea As EntityAttributes = TryCast(selectedLVIs(i).Tag, EntityAttributes)
                            If Not ea Is Nothing Then

                                Dim sLibraryPath As String = Path.Combine(PELTELINBlockLibraryPath, ea.BlockLibrary)

                                piAdhocsSetParms(ea)

                                ' The group is a VB Collection of ListViewItems and is indexed
                                ' from 1. A tag that is not a Collection leaves blockArray empty
                                ' for this item.
                                selectedLVI = TryCast(ea.NodeOriginal.Tag, Collection)
                                If Not selectedLVI Is Nothing Then
                                    blockArray(selectedLVI_index) = New Blocks
                                    For bg As Integer = 1 To selectedLVI.Count
                                        Dim lviBG As ListViewItem = CType(selectedLVI(bg), ListViewItem)
                                        Dim sID As String = Trim(lviBG.SubItems(0).Text)
                                        Dim sDesc As String = Trim(lviBG.SubItems(1).Text)
                                        ea = TryCast(lviBG.Tag, EntityAttributes)

                                        If Not ea Is Nothing Then
                                            ' Only members with both a block and a library become
                                            ' blocks. Because of this check, the fallbacks below
                                            ' take effect only when those values are whitespace.
                                            If Not ea.Block = "" AndAlso Not ea.BlockLibrary = "" Then
                                                sLibraryPath = Path.Combine(PELTELINBlockLibraryPath, ea.BlockLibrary)

                                                Dim block As Block = New Block

                                                block.PayItem = LoadPayItem(ea)

                                                Dim dScale As Double = getBlockScale(ea.BlockScale)

                                                block.BlockName = ea.Block
                                                If Trim(ea.Block) = "" Then
                                                    block.BlockName = sBlockNameInsert
                                                Else
                                                    block.BlockName = ea.Block
                                                End If
                                                If Trim(ea.BlockLibrary) = "" Then
                                                    block.BlockLibraryFilePath = sLibraryPath
                                                Else
                                                    block.BlockLibraryFilePath = Path.Combine(PELTELINBlockLibraryPath, ea.BlockLibrary)
                                                End If

                                                ' A scale of 0 from getBlockScale becomes 1, and the
                                                ' scale is applied equally on all three axes.
                                                If dScale = 0.0 Then dScale = 1.0
                                                block.BlockScale = New Autodesk.AutoCAD.Geometry.Scale3d(dScale, dScale, dScale)

                                                block.BlockLayer = ea.Layer

                                                ' Each member block carries XData built from its own
                                                ' attributes, not from the selected item's
                                                ' attributes.
                                                block.BlockXData = PayitemDataToResultBuffer(LoadSinglePayitemDataX(CType(lviBG.Tag, EntityAttributes)))
                                                block.BlockDescription = sDesc
                                                block.BlockId = sID


                                                block.BlockPreviewIcon = getIconImage(block.BlockName, block.BlockLibraryFilePath)
                                                blockArray(selectedLVI_index).Add(block)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                    ' The index advances even for items without a block, so blockArray,
                    ' payItemArray and pointLayerNames stay aligned by position.
                    selectedLVI_index += 1
                Next
            End If
            StandAloneRegAppTableRecord()

            ' The Static variable keeps one form across clicks. An open form is closed and
            ' replaced, so only one form at a time shows the current selection.
            Static objPLblockGroup As DrawBlockGroupForm = Nothing
            If objPLblockGroup Is Nothing OrElse objPLblockGroup.IsDisposed Then
                objPLblockGroup = New DrawBlockGroupForm(blockArray, payItemArray)
            Else
                objPLblockGroup.Close()
                objPLblockGroup = New DrawBlockGroupForm(blockArray, payItemArray)
            End If


            ' The form is modeless, so the drawing stays usable while it is open.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(objPLblockGroup)

            '<EhFooter>
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        End Try
        '</EhFooter>
    End Sub

    ''' <summary>
    ''' Opens the pavement marking window for one pay item, or for the two newest items in the
    ''' selection history when several are selected.
    ''' </summary>
    Private Sub ToolStripMenuItemPavementMarkingTool_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemPavementMarkingTool.Click

        SendCancel_Command(2)
        '<EhHeader>
        Try
            '</EhHeader>
            'open polyline tool with pay item
            Dim lv As ListView = getVisiblePayitemListview()
            Dim lviList As New List(Of EntityAttributes)
            Dim lvi As ListViewItem
            Dim lviN As ListViewItem
            ' Items come from selectedLVIs and not from the list's own selection, so this relies
            ' on AddSelectedLVI having recorded them. An empty slot throws, and the Catch logs it.
            If lv.SelectedItems.Count > 1 Then
                lvi = selectedLVIs(1)
                lviN = selectedLVIs(2)
            Else
                lvi = selectedLVIs(2)
                lviN = Nothing
            End If
            If lv.SelectedItems.Count > 1 Then
                ' The second item's layer is checked first and then the first item's. If either
                ' check fails, the method returns, and the last assignment leaves the first item's
                ' layer as current.
                isCurrentPayItemLayername = CType(lviN.Tag, EntityAttributes).Layer

                If Not isPayItemLayerSet(False) Then
                    Exit Sub
                End If
            End If

            isCurrentPayItemLayername = CType(lvi.Tag, EntityAttributes).Layer

            If Not isPayItemLayerSet(False) Then
                Exit Sub
            End If
            cObjectName = EM.ExternalProcessing.ToString()
            ' Any loaded window is closed before a new one replaces it.
            If Not pm Is Nothing Then
                If pm.IsLoaded Then pm.Close()
            End If
            lviList.Add(CType(lvi.Tag, EntityAttributes))
            Dim p As PayItemDataBase.Payitem
            ' With two items, the two-pay-item constructor is used and both attributes go to
            ' piAdhocsSetParms; otherwise only one item is used.
            If lv.SelectedItems.Count > 1 Then
                lviList.Add(CType(lviN.Tag, EntityAttributes))

                piAdhocsSetParms(lviList)
                p = LoadPayItem(CType(lvi.Tag, EntityAttributes))
                Dim p2 As PayItemDataBase.Payitem = LoadPayItem(CType(lviN.Tag, EntityAttributes))
                pm = New PavementMarkingTool.PavementMarkingWindow(Proj.CustomDatabasePath, p, p2, 0)
            Else
                piAdhocsSetParms(lviList)
                p = LoadPayItem(CType(lvi.Tag, EntityAttributes))
                pm = New PavementMarkingTool.PavementMarkingWindow(Proj.CustomDatabasePath, p, 0)
            End If
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModelessWindow(pm)
            '<EhFooter>
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                      & " Reason: " & ex.Message)
        End Try
        '</EhFooter>
    End Sub


    ''' <summary>
    ''' Copies the list item's EntityAttributes into a new PayItemDataBase.Payitem. CategoryPath is
    ''' the original tree node's FullPath and is left unset without a node. AlignmentName is the
    ''' alignment combo box's current text.
    ''' </summary>
    Private Function LoadPayItem(ByVal ea As EntityAttributes) As PayItemDataBase.Payitem
        Dim uPayItem As New PayItemDataBase.Payitem
        uPayItem.Attributes = New PayItemDataBase.EntityAttributes
        uPayItem.Attributes.Id = ea.PayItem
        uPayItem.Attributes.Description = ea.Description
        uPayItem.Attributes.ComputeMethod = ea.ComputeMethod
        uPayItem.Attributes.Layer = ea.Layer
        uPayItem.Attributes.Block = ea.Block
        uPayItem.Attributes.BlockLibrary = ea.BlockLibrary
        uPayItem.Attributes.BlockScale = ea.BlockScale
        If Not ea.NodeOriginal Is Nothing Then
            uPayItem.Attributes.CategoryPath = ea.NodeOriginal.FullPath
        End If

        uPayItem.Attributes.AlignmentName = frmMain.ComboBoxAlignmentSelection.Text

        Dim i As Integer = 0
        ' Adhocs are copied element by element into a new array of the same length; an empty
        ' source gives a zero-length array. When the source is Nothing, Attributes.Adhocs is not
        ' set.
        If Not ea.Adhocs Is Nothing Then
            Dim adhocs(ea.Adhocs.Length - 1) As PayItemDataBase.Adhoc
            For Each a As EntityAttributes.Adhoc In ea.Adhocs
                adhocs(i) = New PayItemDataBase.Adhoc
                With adhocs(i)
                    .Locked = a.Locked
                    .Name = a.Name
                    .sType = a.sType
                    .Value = a.Value
                End With
                i += 1
            Next
            uPayItem.Attributes.Adhocs = adhocs
        End If
        Return uPayItem
    End Function

    Private Sub ToolStripMenuItemAssignPayitem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemAssignPayitem.Click
        ' The trailing space ends the command name as Enter would on the AutoCAD command line.
        SendStringToExecute("PELTELIN_EMX_AppendsPayitems ", True, False, False)
    End Sub

    Private Sub ToolStripMenuItemAssignPayitemToArea_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAssignPayitemToArea.Click
        ' This stops with a beep only when no pay item is selected and draw-with-checked mode is
        ' off. The flag is raised before the fill command is queued.
        If SelectedPayitem Is Nothing And Not frmMain.CheckBoxDrawWithCheckedPayItems.Checked Then
            Beep()
            ed_WriteMessage("No pay item selected.")
            Return
        End If
        ShowSelectedPayitemsWarningFlag = True
        SendStringToExecute("PELTELIN_EMX_Fill_Region ", True, False, False)
    End Sub

End Class
End Namespace
