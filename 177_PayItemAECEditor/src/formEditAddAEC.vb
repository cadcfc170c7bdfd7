' Dialog for editing the pay item selected in a ListView, or for adding a new one. The constructor
' takes the ListView, and Load reads the selected item's Tag as the PayItem and the ListView's Tag
' as the pay item list. Load then fills the text boxes, combo boxes and adhoc grid. Choosing a
' compute method refills the grid, and a context menu inserts, deletes, copies and pastes grid
' rows. Apply validates the fields, writes them to the item or to a clone, appends a clone to the
' list and closes with OK.
Imports AECPayItems

Public Class formEditAddAEC

    Dim col As List(Of PayItem)
    Dim ListViewPayitems As ListView
    Dim lvi As ListViewItem = Nothing
    Dim pi As PayItem = Nothing
    ''' <summary>
    ''' Stays True until Load finishes, so SelectedIndexChanged raised while the combo DataSources
    ''' and texts are being set cannot overwrite the grid filled from the pay item.
    ''' </summary>
    Private Initializing As Boolean = True

    ''' <summary>
    ''' The ListView is only stored here; Load reads it later. Load also dereferences Owner, so the
    ''' form must be shown with an owner, for example through ShowDialog(owner).
    ''' </summary>
    Public Sub New(ByRef lv As ListView)

        ListViewPayitems = lv
        InitializeComponent()

    End Sub
    Private Sub formEditAddAEC_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        ' center form over owner 
        Dim OwnerCenter As New Point(CInt(Owner.Location.X + Owner.Width / 2), CInt(Owner.Location.Y + Owner.Height / 2))
        Location = New Point(CInt(OwnerCenter.X - Width / 2), CInt(OwnerCenter.Y - Height / 2))

        ' Only the first selected item is edited; with nothing selected, pi stays Nothing and the
        ' form works in add mode.
        If ListViewPayitems.SelectedItems.Count > 0 Then lvi = ListViewPayitems.SelectedItems(0)

        ' TryCast yields Nothing when the Tag is not a List(Of PayItem); Apply creates a list in
        ' that case.
        col = TryCast(ListViewPayitems.Tag, List(Of PayItem))
        If lvi IsNot Nothing Then pi = TryCast(lvi.Tag, PayItem)

        ' The grid uses its designer columns, so each row is added as Name then Value, matching
        ' cells 0 and 1.
        DataGridViewAdhocs.AutoGenerateColumns = False

        DataGridViewAdhocs.AutoResizeColumns()


        TextBoxPayItemID.AutoCompleteCustomSource = moduleAutoComplete.PayitemsAutoCompleteAEC
        ComboBoxComputeMethod.DataSource = moduleAutoComplete.ComputeMethodsAEC
        TextBoxDescription.AutoCompleteCustomSource = moduleAutoComplete.DescriptionsAutoCompleteAEC
        TextBoxComputeDescription.AutoCompleteCustomSource = moduleAutoComplete.ComputeDescriptionsAutoCompleteAEC

        ComboBoxGroupId.DataSource = moduleAutoComplete.GroupIds
        ComboBoxSpecYear.DataSource = moduleAutoComplete.SpecYears

        ' These placeholder strings are compared literally in ButtonApply, so both places must
        ' change together. With no item to edit, Add is forced on and locked.
        If pi Is Nothing Then
            TextBoxPayItemID.Text = "- Enter Pay Item ID -"
            TextBoxDescription.Text = "- Enter Description -"
            TextBoxComputeDescription.Text = "- Enter Description -"
            CheckBoxAddPayItem.Enabled = False
            CheckBoxAddPayItem.Checked = True
        Else
            'Fill in the adhoc data grid.
            If pi.AdhocGroup IsNot Nothing AndAlso pi.AdhocGroup.Adhocs IsNot Nothing Then
                For Each adhoc As GEOPayItems.PayItem.AdhocClass In pi.AdhocGroup.Adhocs
                    Try
                        ' A failed row add is swallowed, so that adhoc is skipped and the loop
                        ' continues.
                        DataGridViewAdhocs.Rows.Add(adhoc.Name, adhoc.Value)
                    Catch ex As Exception
                    End Try
                Next
            End If

            TextBoxPayItemID.Text = pi.PayItemID.ID
            TextBoxDescription.Text = pi.PayItemDescription
            ComboBoxComputeMethod.Text = pi.ComputeMethod
            TextBoxComputeDescription.Text = pi.ComputeMethodDescription
            ComboBoxGroupId.Text = pi.GroupId
            ComboBoxSpecYear.Text = pi.SpecBookVersion
        End If

        Initializing = False

    End Sub
    Private Sub ComboBoxComputeMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxComputeMethod.SelectedIndexChanged

        If Initializing Then Exit Sub

        Dim cm As moduleAutoComplete.ComputeMethod = TryCast(ComboBoxComputeMethod.SelectedItem, moduleAutoComplete.ComputeMethod)

        ' A compute method without adhocs leaves the current grid rows as they are.
        If cm Is Nothing Then Exit Sub
        If cm.Adhocs Is Nothing Then Exit Sub

        ' Fill in the adhoc data grid.
        DataGridViewAdhocs.Rows.Clear()
        For Each adhoc As GEOPayItems.PayItem.AdhocClass In cm.Adhocs
            Try
                DataGridViewAdhocs.Rows.Add(adhoc.Name, adhoc.Value)
            Catch ex As Exception
            End Try
        Next

    End Sub

    Private Sub ContextMenuStripFavoritesEdit_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripAdhocsEdit.Opening

        ' The menu does not open without a selected row, and Paste is enabled only after Copy has
        ' stored rows.
        If DataGridViewAdhocs.SelectedRows.Count = 0 Then e.Cancel = True
        If CopyRows.Count = 0 Then
            PasteToolStripMenuItem.Enabled = False
        Else
            PasteToolStripMenuItem.Enabled = True
        End If

    End Sub

    Private Sub InsertToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InsertToolStripMenuItem.Click

        Try

            With DataGridViewAdhocs

                ' Inserts as many rows as are selected, each based on the row at this index, at
                ' that same position.
                Dim IndexOfCurrentRow As Integer = New Selected(.SelectedRows.SyncRoot).First.Index

                ' insert as duplicate of current rows
                .Rows.InsertCopies(IndexOfCurrentRow, IndexOfCurrentRow, .SelectedRows.Count)

            End With

        Catch ex As Exception
        End Try

    End Sub

    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteToolStripMenuItem.Click

        Try
            ' Any exception ends the deletion silently.
            For Each r As DataGridViewRow In DataGridViewAdhocs.SelectedRows
                DataGridViewAdhocs.Rows.Remove(r)
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Holds the row objects, not their values; Paste reads cells 0 and 1 at paste time.
    ''' </summary>
    Private CopyRows As New List(Of DataGridViewRow)
    Private Sub CopyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CopyToolStripMenuItem.Click

        Try
            With DataGridViewAdhocs

                CopyRows.Clear()
                For Each item In New Selected(.SelectedRows).Items
                    CopyRows.Add(item.value)
                Next

                ' Clearing the selection after copying lets the user pick a single paste target.
                For Each dgvr As DataGridViewRow In .SelectedRows
                    dgvr.Selected = False
                Next

            End With

        Catch ex As Exception
        End Try

    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PasteToolStripMenuItem.Click

        Try

            With DataGridViewAdhocs

                ' Paste needs exactly one target row; the zero-row case is already stopped when
                ' the menu opens.
                If .SelectedRows.Count > 1 Then
                    MsgBox("This command cannot be performed with multiple selections." & vbLf & vbLf & _
                           "Select a single row and click the command again.", _
                           MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Sub
                End If

                ' do the insert
                For Each dgvr As DataGridViewRow In CopyRows
                    ' Each copy goes above the target row, which moves down each time, so the
                    ' order is kept. Example: copying A and B onto row 5 gives A at 5, B at 6 and
                    ' the target at 7. An empty cell makes ToString throw, and the catch ends the
                    ' paste.
                    .Rows.Insert(.SelectedRows(0).Index, New String() {dgvr.Cells(0).Value.ToString, dgvr.Cells(1).Value.ToString})
                Next

                ' select the rows that were pasted
                .SelectedRows(0).Selected = False
                ' Assumes CurrentRow is the shifted target. In the example, 7 minus 2 gives 5, so
                ' rows 5 and 6 are selected.
                Dim index As Integer = .CurrentRow.Index - CopyRows.Count
                For Each o In CopyRows
                    .Rows(index).Selected = True
                    index += 1
                Next

            End With

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Name = 0 and Value = 1 match the cell order used when rows are added and pasted.
    ''' </summary>
    Private Enum cols
        Name
        Value
    End Enum

    ' ignore data validation errors
    Private Sub DataGridViewAdhocs_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles DataGridViewAdhocs.DataError
        e.Cancel = False
    End Sub


#Region "Common Controls Code"

    ' make textbox text appear as entire text selected
    Private Sub TextBox_Enter(ByVal sender As Object, ByVal e As EventArgs) _
        Handles TextBoxPayItemID.Enter, _
                TextBoxDescription.Enter, _
                TextBoxComputeDescription.Enter

        CType(sender, TextBox).SelectAll()
        ' Selecting on Enter alone is undone by the click that gave focus, so the flag lets the
        ' first MouseClick select all again.
        SelectTextAll = True

    End Sub
    Private SelectTextAll As Boolean = True
    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As EventArgs) _
      Handles TextBoxPayItemID.GotFocus, _
              TextBoxDescription.GotFocus, _
              TextBoxComputeDescription.GotFocus

        SelectTextAll = True

    End Sub

    Private Sub TextBox_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles TextBoxPayItemID.MouseClick, _
                TextBoxDescription.MouseClick, _
                TextBoxComputeDescription.MouseClick


        Try
            If SelectTextAll Then
                CType(sender, TextBox).SelectAll()
                ' Later clicks place the caret normally until the box is entered again.
                SelectTextAll = False
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region

    Private Sub ButtonApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonApply.Click

        ' Switches to the required tab first so the control focused by a failed check is visible.
        TabControl1.SelectedTab = TabPageRequired

        ' validate input
        If TextBoxPayItemID.Text = "- Enter Pay Item ID -" Then
            LabelStatus.Text = "Must enter valid pay item."
            TextBoxPayItemID.Select()
            TextBoxPayItemID.SelectAll()
            Exit Sub
        End If

        ' Index 0 of each combo data source is treated as no choice made.
        If ComboBoxComputeMethod.SelectedIndex = 0 Then
            LabelStatus.Text = "Must enter Compute Method."
            ComboBoxComputeMethod.Select()
            ComboBoxComputeMethod.SelectAll()
            Exit Sub
        End If

        If TextBoxDescription.Text = "- Enter Description -" Then
            LabelStatus.Text = "Must enter description."
            TextBoxDescription.Select()
            TextBoxDescription.SelectAll()
            Exit Sub
        End If

        If TextBoxComputeDescription.Text = "- Enter Description -" Then
            LabelStatus.Text = "Must enter description."
            TextBoxComputeDescription.Select()
            TextBoxComputeDescription.SelectAll()
            Exit Sub
        End If

        If ComboBoxGroupId.SelectedIndex = 0 Then
            LabelStatus.Text = "Must enter Group Id."
            ComboBoxGroupId.Select()
            ComboBoxGroupId.SelectAll()
            Exit Sub
        End If

        If ComboBoxSpecYear.SelectedIndex = 0 Then
            LabelStatus.Text = "Must enter Spec Year."
            ComboBoxSpecYear.Select()
            ComboBoxSpecYear.SelectAll()
            Exit Sub
        End If

        ' create new pay item

        If pi Is Nothing Then
            pi = New PayItem
        End If

        ' When adding, the edits go to a clone, so an existing item edited with Add checked stays
        ' unchanged and the copy is appended.
        If CheckBoxAddPayItem.Checked Then pi = pi.Clone()

        With pi
            .PayItemID.ID = TextBoxPayItemID.Text
            .PayItemDescription = TextBoxDescription.Text
            .ComputeMethod = ComboBoxComputeMethod.Text
            .ComputeMethodDescription = TextBoxComputeDescription.Text
            .SpecBookVersion = ComboBoxSpecYear.Text
            .GroupId = ComboBoxGroupId.Text

            If .AdhocGroup Is Nothing Then .AdhocGroup = New AECPayItems.AdhocGroup
            ' The item's adhocs are rebuilt from the grid rows, replacing its previous adhoc list.
            .AdhocGroup.Adhocs = getAdhocsFromGridAEC(DataGridViewAdhocs)

        End With

        If CheckBoxAddPayItem.Checked Then
            ' col is Nothing only when the ListView's Tag did not hold a pay item list.
            If col Is Nothing Then col = New List(Of PayItem)
            col.Add(pi)
        End If

        ' Setting DialogResult closes a modal dialog with OK; the ListView items are not changed
        ' here.
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
    End Sub

End Class
