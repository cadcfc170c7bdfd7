' A dialog for editing an existing pay item, or creating a new one, in the category stored in the
' Tag of the list view passed to the constructor. On load it reads the first selected list item's
' Tag as the pay item and fills the dropdowns from the shared autocomplete collections. When a pay
' item was found, it also copies that item's attributes and adhoc rows into the controls. A
' context menu on the adhoc grid inserts, deletes, copies and pastes rows, and CopyRows holds the
' copied rows until they are pasted. Apply checks the entries, writes them into the pay item or a
' clone, takes the quantity factor from any "qf" adhoc, and appends the item to the category when
' the add box is checked.
Imports PayItemEMXEditor.moduleMain
Imports PayItemEMXEditor.moduleDatabase
Imports PayItemEMXEditor.moduleAutoComplete
Imports PayItemEMXEditor.moduleEditEntity
Imports PayItemEMXEditor.moduleUtilities

Public Class formEditAdd

    ''' <summary>
    ''' Read from the list view's Tag; TextBoxPayItemID_TextChanged and ButtonApply_Click use it
    ''' without a null check, so that Tag must hold a category.
    ''' </summary>
    Private cat As category
    ''' <summary>
    ''' Stays Nothing when no list item is selected, which puts the dialog in new-item mode.
    ''' </summary>
    Private pi As PayitemCategory.PayItem = Nothing
    Private ListViewPayitems As ListView
    Private lvi As ListViewItem = Nothing
    ''' <summary>
    ''' One-shot flag: the first mouse click after the box gains focus selects all of its text, and
    ''' later clicks only place the caret.
    ''' </summary>
    Private SelectTextAll As Boolean = True
    ''' <summary>
    ''' Holds references to grid rows, not copies of their values; Paste reads the cells as they are
    ''' when it runs.
    ''' </summary>
    Private CopyRows As New List(Of DataGridViewRow)

    ''' <summary>
    ''' Gives the four adhoc fields in the order the row arrays in this form fill the grid's cells.
    ''' </summary>
    Private Enum cols
        Name
        Type
        Locked
        Value
    End Enum

    ''' <summary>
    ''' The list view is stored before the designer setup runs, and the Load handler reads it.
    ''' </summary>
    Sub New(ByRef lv As ListView)

        ' This call is required by the designer.
        ' Add any initialization after the InitializeComponent() call.
        Me.ListViewPayitems = lv
        InitializeComponent()

    End Sub

    Private Sub formEditAdd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Centers the dialog on its owner, so it must be shown with an owner. Example: owner at
        ' (100,50), size 800x600, gives a center of (500,350); a 400x300 dialog then sits at
        ' (300,200).
        Dim p As New Point(Owner.Location.X + Owner.Width / 2, Owner.Location.Y + Owner.Height / 2)
        Location = New Point(p.X - Me.Width / 2, p.Y - Me.Height / 2)

        If ListViewPayitems.SelectedItems.Count > 0 Then
            lvi = ListViewPayitems.SelectedItems(0)
        End If
        ' TryCast yields Nothing when the Tag is not a category.
        cat = TryCast(ListViewPayitems.Tag, category)

        ' Set Pay Item 
        If lvi IsNot Nothing Then pi = TryCast(lvi.Tag, PayitemCategory.PayItem)

        ' Keeps the grid to its designer columns, in the order that the row arrays fill them.
        DataGridViewAdhocs.AutoGenerateColumns = False

        ' Populate Type Dropdown.
        With ColumnAdhocType.Items
            ' The type column accepts only these enum names. A loaded type outside this list
            ' raises DataError, which is handled below.
            .AddRange(AdhocType.String.ToString, _
                      AdhocType.Numeric.ToString, _
                      AdhocType.Quantity.ToString, _
                      AdhocType.Unit.ToString, _
                      AdhocType.Remarks.ToString, _
                      AdhocType.Unknown.ToString)
        End With

        ' The Locked check column stores the text "0" or "1", which matches the Locked value that
        ' is added to each row as text.
        With ColumnAdhocLocked
            .FalseValue = "0"
            .TrueValue = "1"
        End With

        DataGridViewAdhocs.AutoResizeColumns()

        ' Load User AutoComplete Data From Alignment
        TextBoxPayItemID.AutoCompleteCustomSource = PayitemsAutoCompleteEMX
        TextBoxDescription.AutoCompleteCustomSource = DescriptionsAutoCompleteEMX

        ComboBoxBlockLibrary.DataSource = BlockLibraries
        ComboBoxBlockLibrary.AutoCompleteCustomSource = BlockLibrariesAutoComplete
        ComboBoxBlockScale.DataSource = BlockScales

        ComboBoxBlock.AutoCompleteCustomSource = BlocksAutoComplete
        ComboBoxBlock.DataSource = BlockNames

        ComboBoxComputeMethod.DataSource = moduleAutoComplete.ComputeMethodsEMX

        ComboBoxLayer.DataSource = LayerNames
        ComboBoxLayer.AutoCompleteCustomSource = LayerNamesAutoComplete

        ' Initialize Dialog Text
        If pi Is Nothing Then

            ' Initialize New Pay Item
            TextBoxPayItemID.Text = "- Enter Pay Item ID -"
            TextBoxDescription.Text = "- Enter Description -"
            ' Setting the ID text above has already run TextChanged, and these lines then force
            ' the add box on: a new item is always added to the category.
            CheckBoxAddPayItem.Enabled = False
            CheckBoxAddPayItem.Checked = True
            TextBoxQuantityFactor.Text = "1"

        Else

            ' Load Pay Item Dialog
            If Not (pi.ea.Adhocs Is Nothing) Then

                ' Write Adhoc List
                For Each adhoc As EntityAttributes.Adhoc In pi.ea.Adhocs
                    ' Each adhoc gets its own Try, so one that fails is skipped and the rest still
                    ' load.
                    Try

                        Dim value As String = Unquote(adhoc.Value)
                        ' When Tag holds anything other than spaces, the grid shows the unquoted
                        ' Tag in place of Value.
                        If Trim(adhoc.Tag) <> "" Then value = Unquote(adhoc.Tag)
                        Dim row As String() = New String() {Unquote(adhoc.Name), adhoc.sType, adhoc.Locked, value}
                        DataGridViewAdhocs.Rows.Add(row)
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' This assignment fires TextChanged, which unchecks and enables the add box when this
            ' ID is already in the category.
            TextBoxPayItemID.Text = pi.ea.PayItem
            TextBoxDescription.Text = pi.ea.Description
            ComboBoxComputeMethod.Text = pi.ea.ComputeMethod
            ComboBoxLayer.Text = pi.ea.Layer
            ComboBoxBlock.Text = pi.ea.Block
            ComboBoxBlockLibrary.Text = pi.ea.BlockLibrary
            ComboBoxBlockScale.Text = pi.ea.BlockScale
            TextBoxQuantityFactor.Text = pi.ea.QuantityFactor

        End If

        ' Initialize Windows
        TextBoxPayItemID.Select()
        TextBoxPayItemID.SelectAll()

    End Sub

#Region " Edit Data Sheet "

    ''' <summary>
    ''' Selecting on Enter covers focus that arrives by Tab, and the flag lets the next mouse click
    ''' select the whole text once more.
    ''' </summary>
    Private Sub TextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxQuantityFactor.Enter, _
                                                                                           TextBoxDescription.Enter, _
                                                                                           TextBoxPayItemID.Enter

        ' Select All When Tabbing To Textbox
        CType(sender, TextBox).SelectAll()
        SelectTextAll = True

    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxQuantityFactor.GotFocus, _
                                                                                              TextBoxDescription.GotFocus, _
                                                                                              TextBoxPayItemID.GotFocus

        ' Select Next Click As Whole Text When Just Entered Via Mouse
        SelectTextAll = True

    End Sub

    Private Sub TextBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBoxQuantityFactor.MouseClick, _
                                                                                                                    TextBoxDescription.MouseClick, _
                                                                                                                    TextBoxPayItemID.MouseClick

        ' Select Whole Content On Mouse Click One Time
        Try
            If SelectTextAll Then
                CType(sender, TextBox).SelectAll()
                SelectTextAll = False
            End If
        Catch
        End Try

    End Sub

    Private Sub TextBoxPayItemID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxPayItemID.TextChanged

        ' Builds a throwaway pay item from the typed ID and tests whether the category already has
        ' it, using PayitemDBEntityManager as the comparer. If the ID exists, the user may choose
        ' to add a copy; if it is new, adding is forced.
        Dim newPi As New PayitemCategory.PayItem(TextBoxPayItemID.Text)
        If Not cat.PayItemList Is Nothing AndAlso _
            cat.PayItemList.Contains(newPi, PayitemDBEntityManager) Then
            CheckBoxAddPayItem.Checked = False
            CheckBoxAddPayItem.Enabled = True
        Else
            CheckBoxAddPayItem.Checked = True
            CheckBoxAddPayItem.Enabled = False
        End If

    End Sub

    Private Sub ComboBoxBlock_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxBlock.SelectedIndexChanged

        ' The block name is trimmed and upper-cased before the library lookup. A blank result
        ' leaves the current library unchanged.
        Dim s As String = Trim(ComboBoxBlock.SelectedItem).ToUpper
        Dim l As String = BlockLibraryPairs(s)
        If l <> "" Then ComboBoxBlockLibrary.Text = l

        ' Set Defaults
        ComboBoxBlockScale.Text = "1.00000"

    End Sub

    ''' <summary>
    ''' The menu opens only when grid rows are selected, and Paste is enabled only after something
    ''' has been copied.
    ''' </summary>
    Private Sub ContextMenuStripFavoritesEdit_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripAdhocsEdit.Opening

        ' Disable Menu On Empty Selection
        If DataGridViewAdhocs.SelectedRows.Count = 0 Then e.Cancel = True
        If CopyRows.Count = 0 Then
            PasteToolStripMenuItem.Enabled = False
        Else
            PasteToolStripMenuItem.Enabled = True
        End If

    End Sub

    Private Sub InsertToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertToolStripMenuItem.Click

        Try
            With DataGridViewAdhocs
                ' Inserts as many rows as there are selected rows, all at the first selected row's
                ' index and built from that row. Any error is ignored.
                Dim Index As Integer = New Selected(.SelectedRows.SyncRoot).First.Index
                .Rows.InsertCopies(Index, Index, .SelectedRows.Count)
            End With

        Catch ex As Exception

        End Try

    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click

        Try
            For Each r As DataGridViewRow In DataGridViewAdhocs.SelectedRows
                DataGridViewAdhocs.Rows.Remove(r)
            Next
        Catch ex As Exception

        End Try

    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click

        Try
            With DataGridViewAdhocs

                ' Each Copy replaces the previous clipboard rows.
                CopyRows.Clear()

                For Each item As Object In New Selected(.SelectedRows).Items
                    CopyRows.Add(DirectCast(item.value, DataGridViewRow))
                Next

                For Each r As DataGridViewRow In .SelectedRows
                    r.Selected = False
                Next

            End With

        Catch ex As Exception

        End Try

    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click

        Try
            With DataGridViewAdhocs

                ' Paste works against one target row, which is the first selected row.
                If .SelectedRows.Count > 1 Then
                    MsgBox("This command cannot be performed with multiple selections." & vbLf & vbLf & _
                           "Select a single row and click the command again.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                            My.Application.Info.Title)
                    Exit Sub
                End If

                ' Insert Row
                For Each r As DataGridViewRow In CopyRows
                    ' A cell holding Nothing is pasted as an empty string, so every copied row is
                    ' inserted.
                    Dim newId As String() = New String() {Convert.ToString(r.Cells(0).Value), Convert.ToString(r.Cells(1).Value), Convert.ToString(r.Cells(2).Value), Convert.ToString(r.Cells(3).Value)}
                    ' Each insert pushes the selected row down, so the copies land in order above
                    ' it and no row is removed.
                    .Rows.Insert(.SelectedRows(0).Index, newId)
                Next

                ' Re-select rows
                .SelectedRows(0).Selected = False
                ' The current row is taken to be the target, now pushed down past the pasted
                ' copies. Example: if it is now at 5 after two copies were pasted, rows 3 and 4
                ' get selected.
                Dim index As Integer = .CurrentRow.Index - CopyRows.Count
                For Each r As DataGridViewRow In CopyRows
                    .Rows(index).Selected = True
                    index += 1
                Next

            End With

        Catch ex As Exception

        End Try

    End Sub

    Private Sub DataGridViewAdhocs_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridViewAdhocs.DataError
        ' Handling this event keeps the grid from showing its default error dialog, for example
        ' for a type that is not in the dropdown.
        e.Cancel = False
    End Sub

#End Region

    Private Sub ButtonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click

        ' Switching to the required tab makes the field focused by a failed check visible.
        TabControl1.SelectedTab = TabPageRequired

        ' Check Entries
        If TextBoxPayItemID.Text = "- Enter Pay Item ID -" Then
            LabelStatus.Text = "Must enter valid pay item."
            TextBoxPayItemID.Select()
            TextBoxPayItemID.SelectAll()
            Exit Sub
        ElseIf ComboBoxComputeMethod.SelectedIndex = 0 Then
            LabelStatus.Text = "Must enter Compute Method."
            ComboBoxComputeMethod.Select()
            ComboBoxComputeMethod.SelectAll()
            Exit Sub
        ElseIf TextBoxDescription.Text = "- Enter Description -" Then
            LabelStatus.Text = "Must enter description."
            TextBoxDescription.Select()
            TextBoxDescription.SelectAll()
            Exit Sub
        ElseIf Val(TextBoxQuantityFactor.Text) <= 0 Then
            LabelStatus.Text = "Value must be greater than zero."
            TextBoxQuantityFactor.Select()
            TextBoxQuantityFactor.SelectAll()
            Exit Sub
        End If

        ' Save Values
        If pi Is Nothing Then
            pi = New PayitemCategory.PayItem
            ' Temporary value; SetIcon below overwrites it.
            pi.ImageIndex = 4
        End If

        ' Add Pay Item to List if Checked
        If CheckBoxAddPayItem.Checked Then
            ' When adding, the edits go into a clone, so an existing item in the list keeps its
            ' old values. When the box is unchecked, the original object is edited in place.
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
            ' The adhocs are rebuilt from the grid rows, so deleted rows are dropped here.
            .Adhocs = getAdhocsFromGridEMX(DataGridViewAdhocs)

            ' Sync QF to Adhoc QF
            If Not .Adhocs Is Nothing Then
                ' The name is matched without regard to case, and the last "qf" adhoc wins.
                ' Example: an adhoc "qf" with value "2" while the box shows "1" sets
                ' QuantityFactor to "2", and the box is updated to match.
                For Each adhoc As EntityAttributes.Adhoc In .Adhocs
                    If Unquote(adhoc.Name).ToLower = "qf" Then
                        .QuantityFactor = Unquote(adhoc.Value)
                    End If
                Next
            End If
            If .QuantityFactor <> TextBoxQuantityFactor.Text Then
                TextBoxQuantityFactor.Text = .QuantityFactor
            End If

            ' Set Icon
            pi.ImageIndex = SetIcon(pi.ea)

        End With

        If CheckBoxAddPayItem.Checked Then
            ' The category's list is created on the first add.
            If cat.PayItemList Is Nothing Then
                cat.PayItemList = New List(Of PayitemCategory.PayItem)
            End If
            cat.PayItemList.Add(pi)
        End If

        ' This closes the modal dialog with OK. A failed check exits earlier, so the dialog stays
        ' open.
        DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Only Apply writes to the pay item or the category, so cancelling leaves both unchanged.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Do Nothing
    End Sub

End Class
