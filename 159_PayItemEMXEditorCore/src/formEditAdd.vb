''' <summary>
''' Edits the pay item selected in a given ListView, or builds a new one when nothing is selected,
''' inside the category stored in that ListView's Tag. On load it centers itself over its owner,
''' fills its combo boxes from shared lists, and copies the item's fields and adhoc attributes into
''' text boxes and a grid. The grid's context menu inserts, deletes, copies and pastes adhoc rows,
''' keeping copied rows between calls. Apply checks the required fields, writes the form back into
''' the item or a clone, and appends it to the category's list when the add box is checked.
''' </summary>
Public Class formEditAdd
    ''' <summary>
    ''' Adhoc grid columns by position; Load and Paste both build row arrays in this same order.
    ''' </summary>
    Private Enum cols
        Name
        Type
        Locked
        Value
    End Enum
    Private cat As category
    ''' <summary>
    ''' Stays Nothing when no list row was selected, which the form treats as adding a new item.
    ''' </summary>
    Private pi As PayitemCategory.PayItem = Nothing
    Private ListViewPayitems As ListView
    Private lvi As ListViewItem = Nothing
    ''' <summary>
    ''' Lets the first mouse click after a text box gains focus select all its text; later clicks
    ''' place the caret normally.
    ''' </summary>
    Private SelectTextAll As Boolean = True
    ''' <summary>
    ''' Rows captured by Copy and inserted by Paste; an empty list disables Paste in the context
    ''' menu.
    ''' </summary>
    Private CopyRows As New List(Of DataGridViewRow)
    ''' <summary>
    ''' Load reads this ListView, so it must be passed before the form is shown.
    ''' </summary>
    Sub New(ByRef lv As ListView)
        ListViewPayitems = lv
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    Private Sub formEditAdd_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Needs Owner to be set, for example by showing the form with an owner. Example: owner at
        ' (100,50) sized 800x600 gives center (500,350), so a 400x300 form lands at (300,200).
        Dim np As Point = New Point(Owner.Location.X + Owner.Width / 2, Owner.Location.Y + Owner.Height / 2)
        Location = New Point(np.X - Width / 2, np.Y - Height / 2)

        ' Only the first selected item is edited, even when several are selected.
        If ListViewPayitems.SelectedItems.Count > 0 Then
            lvi = ListViewPayitems.SelectedItems(0)
        End If
        ' The category comes from the ListView's Tag; the pay item ID check and Apply both use its
        ' PayItemList.
        cat = TryCast(ListViewPayitems.Tag, category)
        If lvi IsNot Nothing Then
            pi = TryCast(lvi.Tag, PayitemCategory.PayItem)
        End If
        DataGridViewAdhocs.AutoGenerateColumns = False

        ' Type cells only show values that match one of these enum names.
        ColumnAdhocType.Items.AddRange(New Object() {AdhocType.String.ToString, AdhocType.Numeric.ToString, AdhocType.Quantity.ToString, AdhocType.Unit.ToString, AdhocType.Remarks.ToString, AdhocType.Unknown.ToString})
        ' Locked cells hold the strings "0" and "1", matching the adhoc Locked values loaded
        ' below.
        ColumnAdhocLocked.FalseValue = "0"
        ColumnAdhocLocked.TrueValue = "1"
        DataGridViewAdhocs.AutoResizeColumns()

        TextBoxPayItemID.AutoCompleteCustomSource = PayitemsAutoCompleteEMX
        TextBoxDescription.AutoCompleteCustomSource = DescriptionsAutoCompleteEMX

        ComboBoxBlockLibrary.DataSource = BlockLibraries
        ComboBoxBlockLibrary.AutoCompleteCustomSource = BlockLibrariesAutoComplete

        ComboBoxBlockScale.DataSource = BlockScales

        ComboBoxBlock.AutoCompleteCustomSource = BlocksAutoComplete
        ComboBoxBlock.DataSource = BlockNames

        ComboBoxComputeMethod.DataSource = ComputeMethodsEMX

        ComboBoxLayer.DataSource = LayerNames
        ComboBoxLayer.AutoCompleteCustomSource = LayerNamesAutoComplete

        'Note: To add a new payitem, we make a new pi object, setting its properties
        'to the property values in the form. To modify a payitem, we can just set
        'the existing property values of the pi object to the form values.

        If pi Is Nothing Then
            ' Apply compares against these exact placeholder texts to reject fields the user never
            ' filled in.
            TextBoxPayItemID.Text = "- Enter Pay Item ID -"
            TextBoxDescription.Text = "- Enter Description -"
            ' A new item can only be added, so the checkbox is forced on and locked.
            CheckBoxAddPayItem.Enabled = False
            CheckBoxAddPayItem.Checked = True
            TextBoxQuantityFactor.Text = "1"
        Else
            If pi.ea.Adhocs IsNot Nothing Then
                For Each adhoc As EntityAttributes.Adhoc In pi.ea.Adhocs
                    Try
                        ' A non-blank Tag replaces Value as the shown value; a failing adhoc is
                        ' skipped and the rest still load.
                        Dim s As String = Unquote(adhoc.Value)
                        If Trim(adhoc.Tag) <> "" Then s = Unquote(adhoc.Tag)
                        Dim row As String() = New String() {Unquote(adhoc.Name), adhoc.sType, adhoc.Locked, s}
                        DataGridViewAdhocs.Rows.Add(row)
                    Catch ex As Exception

                    End Try
                Next
            End If
            TextBoxPayItemID.Text = pi.ea.PayItem
            TextBoxDescription.Text = pi.ea.Description
            ComboBoxComputeMethod.Text = pi.ea.ComputeMethod
            ComboBoxLayer.Text = pi.ea.Layer
            ComboBoxBlock.Text = pi.ea.Block
            ComboBoxBlockLibrary.Text = pi.ea.BlockLibrary
            ComboBoxBlockScale.Text = pi.ea.BlockScale
            TextBoxQuantityFactor.Text = pi.ea.QuantityFactor
        End If

        ' Starts with the ID field focused and its text selected, ready to overwrite.
        TextBoxPayItemID.Select()
        TextBoxPayItemID.SelectAll()
    End Sub
    ''' <summary>
    ''' Entering a field selects its text and re-arms the first-click select.
    ''' </summary>
    Private Sub TextBox_Enter(sender As Object, e As EventArgs) Handles TextBoxPayItemID.Enter, TextBoxDescription.Enter, TextBoxQuantityFactor.Enter
        CType(sender, TextBox).SelectAll()
        SelectTextAll = True
    End Sub
    Private Sub TextBox_GotFocus(sender As Object, e As EventArgs) Handles TextBoxPayItemID.GotFocus, TextBoxDescription.GotFocus, TextBoxQuantityFactor.GotFocus
        SelectTextAll = True
    End Sub
    ''' <summary>
    ''' A click would otherwise move the caret and drop the selection made on Enter, so only the
    ''' first click after focus selects all.
    ''' </summary>
    Private Sub TextBox_MouseClick(sender As Object, e As MouseEventArgs) Handles TextBoxPayItemID.MouseClick, TextBoxDescription.MouseClick, TextBoxQuantityFactor.MouseClick
        Try
            If SelectTextAll Then
                CType(sender, TextBox).SelectAll()
                SelectTextAll = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TextBoxPayItemID_TextChanged(sender As Object, e As EventArgs) Handles TextBoxPayItemID.TextChanged
        ' Runs on every change of the ID, including when Load sets it. A matching ID, compared
        ' with PayitemDBEntityManager as the comparer, leaves adding optional; an unknown ID
        ' forces the item to be added.
        Dim npi = New PayitemCategory.PayItem(TextBoxPayItemID.Text)
        If cat.PayItemList IsNot Nothing AndAlso cat.PayItemList.Contains(npi, PayitemDBEntityManager) Then
            CheckBoxAddPayItem.Checked = False
            CheckBoxAddPayItem.Enabled = True
        Else
            CheckBoxAddPayItem.Checked = True
            CheckBoxAddPayItem.Enabled = False
        End If
    End Sub
    Private Sub ComboBoxBlock_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxBlock.SelectedIndexChanged
        ' The trimmed, upper-cased block name is the key into BlockLibraryPairs; a found library
        ' fills the library box, and the scale resets to 1 on every block change.
        Dim blockName = Trim(ComboBoxBlock.SelectedItem).ToUpper
        Dim blockLibrary As String = CType(BlockLibraryPairs(blockName), String)
        If blockLibrary <> "" Then ComboBoxBlockLibrary.Text = blockLibrary
        ComboBoxBlockScale.Text = "1.00000"
    End Sub
    Private Sub ContextMenuStripFavoritesEdit_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripAdhocsEdit.Opening
        ' The menu does not open unless at least one row is selected.
        If DataGridViewAdhocs.SelectedRows.Count = 0 Then e.Cancel = True
        If (CopyRows.Count = 0) Then PasteToolStripMenuItem.Enabled = False Else PasteToolStripMenuItem.Enabled = True
    End Sub
    Private Sub InsertToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertToolStripMenuItem.Click
        Try
            With DataGridViewAdhocs
                Dim iSelectedIndex As Integer = New Selected(.SelectedRows.SyncRoot).First.Index
                ' Inserts as many rows as are selected, at the first selected row's position,
                ' using that row as the copy source.
                .Rows.InsertCopies(iSelectedIndex, iSelectedIndex, .SelectedRows.Count)
            End With
        Catch ex As Exception

        End Try
    End Sub
    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click
        Try
            For Each row As DataGridViewRow In DataGridViewAdhocs.SelectedRows
                DataGridViewAdhocs.Rows.Remove(row)
            Next
        Catch ex As Exception

        End Try
    End Sub
    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        Try
            With DataGridViewAdhocs
                ' Each Copy replaces the previous set instead of adding to it.
                CopyRows.Clear()
                Dim sja As New Selected(.SelectedRows)
                For Each row As Object In sja.Items
                    CopyRows.Add(row.value)
                Next
                ' Clears the selection so the user picks the paste target afresh.
                For Each row As DataGridViewRow In .SelectedRows
                    row.Selected = False
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub
    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click
        Try
            'Note: Paste inserts before current selected row.
            With DataGridViewAdhocs
                ' Rows are inserted before the single selected row, so more than one selection has
                ' no clear target.
                If .SelectedRows.Count > 1 Then
                    Dim s = "This command cannot be performed with multiple selections." & vbLf & vbLf & "Select a single row and click the command again."
                    MsgBox(s, MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Sub
                End If
                For Each row As DataGridViewRow In CopyRows
                    ' Cells are read by position in cols order; an empty cell is pasted as an
                    ' empty string.
                    Dim values As String() = {Convert.ToString(row.Cells(0).Value),
             Convert.ToString(row.Cells(1).Value),
             Convert.ToString(row.Cells(2).Value),
         Convert.ToString(row.Cells(3).Value)}

                    ' Each insert pushes the selected row down, so copies keep their order above
                    ' it. Example: selected row 5 with two copies puts them at 5 and 6 and the
                    ' target at 7.
                    .Rows.Insert(.SelectedRows(0).Index, values)
                Next
                .SelectedRows(0).Selected = False
                ' The current row has moved down by the number pasted, so backing up by that count
                ' reaches the first pasted row: current 7 minus 2 gives 5.
                Dim iRowIndex As Integer = .CurrentRow.Index - CopyRows.Count
                For Each row As DataGridViewRow In CopyRows
                    .Rows(iRowIndex).Selected = True
                    iRowIndex += 1
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub
    Private Sub DataGridViewAdhocs_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridViewAdhocs.DataError
        ' Handling the event keeps the grid from showing its default error dialog for a bad cell
        ' value.
        e.Cancel = False
    End Sub
    Private Sub ButtonApply_Click(sender As Object, e As EventArgs) Handles ButtonApply.Click
        ' Shows the required tab so the status message and focused field are visible.
        TabControl1.SelectedTab = TabPageRequired
        If TextBoxPayItemID.Text = "- Enter Pay Item ID -" Then
            LabelStatus.Text = "Must enter valid pay item."
            TextBoxPayItemID.Select()
            TextBoxPayItemID.SelectAll()
            Exit Sub
        End If
        ' Index 0 counts as no method chosen, so the first compute method entry acts as a
        ' placeholder.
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
        ' Val reads only the leading number, so "2abc" gives 2 and passes, while "abc" or "0.5"
        ' gives less than 1 and is rejected.
        If Val(TextBoxQuantityFactor.Text) < 1 Then
            LabelStatus.Text = "Value must be greater than zero."
            TextBoxQuantityFactor.Select()
            TextBoxQuantityFactor.SelectAll()
            Exit Sub
        End If

        If pi Is Nothing Then
            'User is adding a new payitem.
            pi = New PayitemCategory.PayItem
            ' This icon is replaced by SetIcon below once the fields are written.
            pi.ImageIndex = 4
        End If
        If CheckBoxAddPayItem.Checked Then
            ' With adding on, the form's values go into a clone, so an existing list item is left
            ' unchanged and the copy is appended.
            pi = pi.Clone
        End If
        With pi.ea
            .PayItem = TextBoxPayItemID.Text
            .Description = TextBoxDescription.Text
            .ComputeMethod = ComboBoxComputeMethod.Text
            .Layer = ComboBoxLayer.Text
            .Block = ComboBoxBlock.Text
            .BlockLibrary = ComboBoxBlockLibrary.Text
            .BlockScale = ComboBoxBlockScale.Text
            .QuantityFactor = TextBoxQuantityFactor.Text
            ' An adhoc named qf, matched without quotes and case, overrides the quantity factor
            ' text box, which is then updated to show it.
            .Adhocs = getAdhocsFromGridEMX(DataGridViewAdhocs)
            If .Adhocs IsNot Nothing Then
                For Each adhoc In .Adhocs
                    If Unquote(adhoc.Name).ToLower = "qf" Then
                        .QuantityFactor = Unquote(adhoc.Value)
                    End If
                Next
            End If
            If .QuantityFactor <> TextBoxQuantityFactor.Text Then
                TextBoxQuantityFactor.Text = .QuantityFactor
            End If
            pi.ImageIndex = SetIcon(pi.ea)
        End With

        'If user checked add payitem checkbox, then add the payitem to the category.
        If CheckBoxAddPayItem.Checked Then
            ' The list is created on first add when the category has none.
            If cat.PayItemList Is Nothing Then
                cat.PayItemList = New List(Of PayitemCategory.PayItem)
            End If
            cat.PayItemList.Add(pi)
        End If

        ' Reports OK, which closes the form when it is shown as a dialog.
        DialogResult = DialogResult.OK
    End Sub
    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click

    End Sub

End Class
