' Option Compare Text makes every plain string comparison here case-insensitive, such as PayitemID
' = "" and the pay item match in PropertiesPayitemToTop. The code manages a list of chosen pay
' items on the user control. Entries arrive by drag-and-drop of row indexes from lvPayitems or by
' copying the rows selected in another list view. Context menus remove, reorder, append or replace
' entries, and each menu's Opening and Closing handlers turn UndockedKeepFocus on and off as a
' pair. Each entry's Name is its first column text plus its second column text, and that key keeps
' duplicates out of ListViewSelectedPayitems.
Option Compare Text

Imports System.ComponentModel
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    'Handles left mouse click for hyperlink in listviewproperties.
    Private Sub ListViewProperties_MouseClick(sender As Object, e As MouseEventArgs) Handles ListViewProperties.MouseClick
        Dim l As ListView = DirectCast(sender, ListView)

        If (e.Button = MouseButtons.Left) Then
            Try
                ' GetItemAt returns the row under the cursor, and any cell of that row can be
                ' clicked.
                Dim subItem As ListViewItem = l.GetItemAt(e.X, e.Y)

                ' Only rows whose first column contains the PayItem enum name act as links. InStr
                ' returns 0 when the name is not found, so "< 1" exits for every other row, and
                ' the text comparison means "payitem 2" matches as well as "PayItem 2".
                If InStr(subItem.SubItems(0).Text, PayitemCol.PayItem.ToString, CompareMethod.Text) < 1 Then Exit Sub
                ' The second column holds the pay item ID, and a blank or all-space ID means there
                ' is nothing to edit.
                Dim PayitemID As String = Trim(subItem.SubItems(1).Text)
                If PayitemID = "" Then Exit Sub

                ' ListViewProperties.Tag must hold the ObjectId of the entity whose properties are
                ' listed, because the cast turns it into the entity to edit.
                EditEntity(CType(ListViewProperties.Tag, ObjectId), PayitemID)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        End If


    End Sub

    'Menu item for select pay items from entity.
    Private Sub SelectPayItemsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectPayItemsToolStripMenuItem.Click
        ' CurrentObjectID is the entity currently shown on the control, and its pay items are
        ' copied from there.
        CopyEntityPayItems(CurrentObjectID)
    End Sub

    ''' <summary>
    ''' The dragged text is a comma-separated list of indexes into lvPayitems. For example, "3,7,"
    ''' splits into "3", "7" and "", and the empty piece is skipped by the check below.
    ''' </summary>
    Private Sub ListViewSelectedPayitems_DragDrop(sender As Object, e As DragEventArgs) Handles ListViewSelectedPayitems.DragDrop
        Try
            Dim showMsg As Boolean = False

            If e.Data.GetDataPresent(DataFormats.Text) Then

                Dim arIndexes() As String = Split(e.Data.GetData(DataFormats.Text).ToString, ",")

                For Each index As String In arIndexes
                    If index <> "" Then

                        ' Cloning leaves the source row in lvPayitems. A non-numeric or
                        ' out-of-range index throws here, which stops the loop at that index and
                        ' is logged below, while items already added stay in the list.
                        Dim newItem As ListViewItem = CType(lvPayitems.Items(CInt(index)).Clone, ListViewItem)
                        ' The duplicate key joins the first and second column texts, so row "A"
                        ' with ID "101" gets the key "A101". A second drop of that row is skipped
                        ' and only raises the message flag.
                        If Not ListViewSelectedPayitems.Items.ContainsKey(newItem.Text & newItem.SubItems(1).Text) Then
                            newItem.Name = newItem.Text & newItem.SubItems(1).Text
                            ' Turning off UseItemStyleForSubItems is what lets the second column
                            ' keep BackColorData while the row itself uses BackColorNormal.
                            newItem.UseItemStyleForSubItems = False
                            newItem.BackColor = BackColorNormal
                            newItem.SubItems(1).BackColor = BackColorData
                            ListViewSelectedPayitems.Items.Add(newItem)
                        Else
                            showMsg = True
                        End If

                    End If
                Next

                ' One skipped duplicate is enough to choose the "already selected" message, even
                ' when other items were added in the same drop.
                If showMsg Then
                    ed_WriteMessage("Some pay item(s) already selected.")
                Else
                    ed_WriteMessage("Selected pay item(s) added to list.")
                End If

                ' Clearing both selections and switching to TabPageSelected shows the user the
                ' updated list with nothing highlighted.
                lvPayitems.SelectedItems.Clear()
                ListViewSelectedPayitems.SelectedItems.Clear()

                TabControl1.SelectedTab = TabPageSelected

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ListViewSelectedPayitems_DragEnter(sender As Object, e As DragEventArgs) Handles ListViewSelectedPayitems.DragEnter
        ' Only text data is accepted. Otherwise Effect stays at its default, and the list refuses
        ' the drop.
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    'Handles left mouse click for hyperlink in ListViewSelectedPayitems.
    Private Sub ListViewSelectedPayitems_MouseClick(sender As Object, e As MouseEventArgs) Handles ListViewSelectedPayitems.MouseClick
        If e.Button = MouseButtons.Left Then

            Try
                ' A row whose Tag is an EntityAttributes may carry a linked
                ' TextFilterListViewItem, and that linked row is revealed and selected in
                ' lvPayitems.
                Dim clickedData As EntityAttributes = TryCast(ListViewSelectedPayitems.GetItemAt(e.X, e.Y).Tag, EntityAttributes)
                Dim itm As ListViewItem = If(clickedData Is Nothing, Nothing, clickedData.TextFilterListViewItem)

                If Not itm Is Nothing Then
                    ' The linked row can only be scrolled to once lvPayitems is shown, so
                    ' lvFilteredPayitems is hidden in its place.
                    If Not lvPayitems.Visible Then
                        lvPayitems.Visible = True
                        lvFilteredPayitems.Visible = False
                    End If

                    lvPayitems.SelectedItems.Clear()

                    itm.EnsureVisible()
                    itm.Selected = True
                Else
                    ' Without a linked row, the search falls back to the entry's EntityAttributes
                    ' data or, when the entry has no Tag, to its text as an ID.
                    itm = ListViewSelectedPayitems.GetItemAt(e.X, e.Y)
                    If Not itm Is Nothing Then
                        Dim ea As EntityAttributes = TryCast(itm.Tag, EntityAttributes)
                        If Not ea Is Nothing Then
                            FindByItemData(ea, False)
                        Else
                            FindByItemID(itm.Text, False, 0)
                        End If
                    End If
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        End If
    End Sub

    '*** For UCEntityManager only.
    Public Sub PropertiesPayitemToTop(ByVal _payItem As String)
        ' An empty or all-space pay item leaves the list untouched.
        If Trim(_payItem) = "" Then Exit Sub

        Try
            For Each itm As ListViewItem In ListViewProperties.Items
                ' The same link rule as the mouse click applies: a row qualifies when its first
                ' column contains the PayItem name and its trimmed second column equals the
                ' trimmed argument.
                If InStr(itm.SubItems(0).Text, PayitemCol.PayItem.ToString, CompareMethod.Text) <> 0 Then
                    If Trim(itm.SubItems(1).Text) = Trim(_payItem) Then
                        itm.Selected = True
                        itm.EnsureVisible()
                        ' Setting TopItem scrolls the first match to the top of the view, and Exit
                        ' Sub stops at that first match.
                        ListViewProperties.TopItem = itm
                        ListViewProperties.TopItem = itm
                        Exit Sub
                    End If
                End If
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    'Menu item for removing a pay item.
    Private Sub RemovePayitemToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemRemovePayitem.Click
        ' Each selected entry is removed through a late-bound call on Object.
        For Each item As Object In ListViewSelectedPayitems.SelectedItems
            item.remove()
        Next

        ' After removal, drawing with checked pay items is switched off when the list is empty or
        ' no entry is checked, since no checked entry is left to draw with.
        If ListViewSelectedPayitems.Items.Count < 1 OrElse ListViewSelectedPayitems.CheckedItems.Count < 1 Then
            CheckBoxDrawWithCheckedPayItems.Checked = False
            CheckBoxDrawWithCheckedPayItems.Enabled = False
        End If
    End Sub

    'Menu item for clearing list of selected pay items.
    Private Sub ClearListToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearListToolStripMenuItem.Click
        ' Clearing the list leaves no checked entry, so the draw checkbox is reset and disabled in
        ' the same way as after a removal.
        ListViewSelectedPayitems.Items.Clear()

        CheckBoxDrawWithCheckedPayItems.Checked = False
        CheckBoxDrawWithCheckedPayItems.Enabled = False
    End Sub

    'Menu item for moving selected pay item to top of the list.
    Private Sub MoveTopToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemMoveTop.Click
        Try
            ' The move works by cloning the selected entry, removing the original and inserting
            ' the clone at the new index. The context menu enables this only when exactly one
            ' entry is selected, and an empty selection throws here and is logged.
            Dim newItem As ListViewItem = CType(ListViewSelectedPayitems.SelectedItems(0).Clone, ListViewItem)
            ListViewSelectedPayitems.SelectedItems(0).Remove()
            ListViewSelectedPayitems.Items.Insert(0, newItem)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    'Menu item for moving selected pay item up a step in the list.
    Private Sub MoveUpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemMoveUp.Click
        Try
            ' Example: for an entry at index 2, newIndex is 1, so after removal the clone goes in
            ' ahead of the entry that was at index 1. For an entry at index 0, newIndex is -1 and
            ' the method exits.
            Dim newIndex As Integer = ListViewSelectedPayitems.SelectedItems(0).Index - 1
            If newIndex < 0 Then Exit Sub
            Dim newItem As ListViewItem = CType(ListViewSelectedPayitems.SelectedItems(0).Clone, ListViewItem)
            ListViewSelectedPayitems.SelectedItems(0).Remove()

            ListViewSelectedPayitems.Items.Insert(newIndex, newItem)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    'Menu item for moving selected pay item down a step in the list.
    Private Sub MoveDownToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemMoveDown.Click
        Try
            ' Example with A B C D E and C selected (index 2): newIndex is 3. Removing C gives A B
            ' D E, and inserting at 3 gives A B D C E. For the last entry (index 4), newIndex 5
            ' exceeds Count - 1, so the method exits.
            Dim newIndex As Integer = ListViewSelectedPayitems.SelectedItems(0).Index + 1
            If newIndex > ListViewSelectedPayitems.Items.Count - 1 Then Exit Sub
            Dim newItem As ListViewItem = CType(ListViewSelectedPayitems.SelectedItems(0).Clone, ListViewItem)
            ListViewSelectedPayitems.SelectedItems(0).Remove()

            ListViewSelectedPayitems.Items.Insert(newIndex, newItem)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    'Menu item for appends checked pay items.
    Private Sub AppendsPayItemsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAppendsPayItems.Click
        ' The warning flag is cleared before the command is queued. The trailing space ends the
        ' command name on the AutoCAD command line, like pressing Enter.
        ShowSelectedPayitemsWarningFlag = False

        SendStringToExecute("PELTELIN_EMX_AppendsPayitems ", True, False, False)
    End Sub

    'Menu item for replace checked pay items.
    Private Sub ReplacePayItemsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemReplacePayItems.Click
        ' This works like the append item, but queues the replace command instead.
        ShowSelectedPayitemsWarningFlag = False

        SendStringToExecute("PELTELIN_EMX_ReplacesPayitems ", True, False, False)
    End Sub

    'Handles pay items for draw.
    Private Sub CheckBoxDrawWithCheckedPayItems_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxDrawWithCheckedPayItems.CheckedChanged
        ' The draw pay item is reset first, so it stays Nothing when the box is unchecked. When
        ' the box is checked, the first checked entry of frmMain's list becomes the pay item to
        ' draw with.
        SelectedPayitem = Nothing

        If CheckBoxDrawWithCheckedPayItems.Checked Then SelectedPayitem = frmMain.ListViewSelectedPayitems.CheckedItems(0)

        ' LastListView and the selections in both source lists are cleared, so a pay item chosen
        ' earlier there does not compete with the checked entry.
        LastListView = Nothing

        ListViewPayitems.SelectedItems.Clear()
        ListViewFilteredPayitems.SelectedItems.Clear()
    End Sub

    ''' <summary>
    ''' For each checked entry, the row in its Tag's ListViewItemOriginal is selected in the source
    ''' list. Entries without a Tag are skipped.
    ''' </summary>
    Private Sub SelectCheckedPayItemsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Try
            ListViewPayitems.SelectedItems.Clear()

            For Each item As ListViewItem In ListViewSelectedPayitems.CheckedItems
                If Not item.Tag Is Nothing Then
                    CType(item.Tag, EntityAttributes).ListViewItemOriginal.Selected = True
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    'Disables and enables keepfocus when SelectedPayItemsContextMenu open and close.
    Private Sub ContextMenuStripSelectedPayItems_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripSelectedPayItems.Opening
        ' Keep-focus is turned on for the menu's lifetime. Each cancel path turns it off again,
        ' because a cancelled menu never opens and so its Closing handler would not run.
        UndockedKeepFocus(True)

        If ListViewSelectedPayitems.Items.Count < 1 Then
            UndockedKeepFocus(False)
            e.Cancel = True
            Exit Sub
        End If

        ' Append and Replace need at least one checked entry, and their captions switch to the
        ' plural when more than one entry is checked.
        If ListViewSelectedPayitems.CheckedItems.Count = 0 Then
            ToolStripMenuItemAppendsPayItems.Enabled = False
            ToolStripMenuItemReplacePayItems.Enabled = False
        Else
            ToolStripMenuItemAppendsPayItems.Enabled = True
            ToolStripMenuItemReplacePayItems.Enabled = True

            If ListViewSelectedPayitems.CheckedItems.Count > 1 Then
                ToolStripMenuItemAppendsPayItems.Text = "&Append Checked Pay Items"
                ToolStripMenuItemReplacePayItems.Text = "&Replace Checked Pay Items"
            Else
                ToolStripMenuItemAppendsPayItems.Text = "&Append Checked Pay Item"
                ToolStripMenuItemReplacePayItems.Text = "&Replace Checked Pay Item"
            End If
        End If

        If ListViewSelectedPayitems.SelectedItems.Count > 0 Then
            ToolStripMenuItemRemovePayitem.Enabled = True
        Else
            ToolStripMenuItemRemovePayitem.Enabled = False
        End If

        If ListViewSelectedPayitems.SelectedItems.Count > 1 Then
            ToolStripMenuItemRemovePayitem.Text = "R&emove Items"
        Else
            ToolStripMenuItemRemovePayitem.Text = "R&emove Item"
        End If

        ' Top, Up and Down all act on SelectedItems(0), so they are enabled only for exactly one
        ' selected entry in a list of two or more.
        If ListViewSelectedPayitems.Items.Count > 1 AndAlso ListViewSelectedPayitems.SelectedItems.Count = 1 Then
            ToolStripMenuItemMoveTop.Enabled = True
            ToolStripMenuItemMoveUp.Enabled = True
            ToolStripMenuItemMoveDown.Enabled = True
        Else
            ToolStripMenuItemMoveTop.Enabled = False
            ToolStripMenuItemMoveUp.Enabled = False
            ToolStripMenuItemMoveDown.Enabled = False
        End If

    End Sub

    Private Sub ContextMenuStripSelectedPayItems_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles ContextMenuStripSelectedPayItems.Closing
        UndockedKeepFocus(False)
    End Sub

    'Disables and enables keepfocus when EntityAttributesContextMenu open and close.
    Private Sub ContextMenuStripEntityPayItems_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripEntityPayItems.Opening
        UndockedKeepFocus(True)

        ' An empty properties list cancels this menu the same way, turning keep-focus off first.
        If ListViewProperties.Items.Count < 1 Then
            UndockedKeepFocus(False)
            e.Cancel = True
        End If
    End Sub

    Private Sub ContextMenuStripEntityPayItems_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles ContextMenuStripEntityPayItems.Closing
        UndockedKeepFocus(False)
    End Sub

    ''' <summary>
    ''' Passing Nothing empties the selected list and adds nothing. Otherwise the rows selected in
    ''' _lv are copied in, using the same Name key and duplicate rule as a drag-drop.
    ''' </summary>
    Public Sub RefreshPayitems(ByVal _lv As ListView)
        Try
            If _lv Is Nothing Then
                ListViewSelectedPayitems.Items.Clear()
                Exit Sub
            End If

            Dim showMsg As Boolean = False

            For Each itm As ListViewItem In _lv.SelectedItems
                ' Only rows with an ImageIndex above 1 are copied, and the others are skipped
                ' silently.
                If itm.ImageIndex > 1 Then
                    If Not ListViewSelectedPayitems.Items.ContainsKey(itm.Text & itm.SubItems(1).Text) Then
                        ' Unlike a drag-drop, which clones the whole row, the new entry carries
                        ' only the first two column texts.
                        Dim newItem As New ListViewItem(itm.Text)
                        newItem.Name = itm.Text & itm.SubItems(1).Text
                        newItem.SubItems.Add(itm.SubItems(1).Text)
                        newItem.UseItemStyleForSubItems = False
                        newItem.BackColor = BackColorNormal
                        newItem.SubItems(1).BackColor = BackColorData
                        ' Rows from lvPayitems keep their own Tag. Rows from any other list view
                        ' are assumed to hold an EntityAttributes, and they take the Tag of its
                        ' linked TextFilterListViewItem, so the entry's Tag matches the
                        ' corresponding lvPayitems row.
                        If itm.ListView.Name = lvPayitems.Name Then
                            newItem.Tag = itm.Tag
                        Else
                            newItem.Tag = CType(itm.Tag, EntityAttributes).TextFilterListViewItem.Tag
                        End If

                        ListViewSelectedPayitems.Items.Add(newItem)
                    Else
                        showMsg = True
                    End If
                End If
            Next

            If showMsg Then
                ed_WriteMessage("Some pay item(s) already selected.")
            Else
                ed_WriteMessage("Selected pay item(s) added to list.")
            End If

            ListViewSelectedPayitems.SelectedItems.Clear()

            TabControl1.SelectedTab = TabPageSelected

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    'Refreshes properties.
    Private Sub ComboBoxRegAppNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxRegAppNames.SelectedIndexChanged
        Try
            ' Index 0 shows the properties with no XData, because RefreshProperties gets a Nothing
            ' buffer. Any other index loads the XData registered under the chosen application
            ' name.
            If ComboBoxRegAppNames.SelectedIndex = 0 Then
                RefreshProperties(CType(Nothing, ResultBuffer), False)
            Else
                RefreshProperties(ComboBoxRegAppNames.SelectedItem.ToString)
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Public Sub RefreshProperties(ByVal RegAppName As String)
        ' The document is locked and read through an open-close transaction. The Commit in Finally
        ' ends the transaction even when the read throws, and since there is no Catch the
        ' exception still reaches the caller.
        Using doc.LockDocument
            Using txnLocal As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                Try

                    Dim rb As ResultBuffer = Nothing

                    ' With no current entity, rb stays Nothing and the result is the same as
                    ' choosing index 0 in the combo box.
                    If Not CurrentObjectID.IsNull Then
                        ' GetXDataForApplication returns Nothing when the entity holds no XData
                        ' for that application name, and that Nothing is passed on unchanged.
                        rb = CType(txnLocal.GetObject(CurrentObjectID, OpenMode.ForRead, False), Entity).GetXDataForApplication(RegAppName)
                    End If

                    RefreshProperties(rb, False)

                Finally
                    txnLocal.Commit()
                End Try
            End Using
        End Using
    End Sub

End Class
End Namespace
