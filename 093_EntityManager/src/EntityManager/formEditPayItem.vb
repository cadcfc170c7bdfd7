' Edits one pay item whose data travels as EntityAttributes in the Tag of the ListViewItem given
' to the constructor. Load fills the method-type list and the adhoc grid's columns, and then
' LoadPayItem copies the item's fields and adhocs into the controls. OK writes the controls back,
' rebuilds the row's text and five columns, and reads the adhocs back from the grid. A "qf" adhoc
' overrides the quantity factor. The same columns are then copied onto a linked filter-list item
' and an alternate or original item. The grid's context menu inserts, deletes, copies and pastes
' adhoc rows, and copied rows are held in CopyRows between Copy and Paste.
Imports System.ComponentModel
Imports System.Reflection

Namespace EntityManager
Public Class formEditPayItem

    ''' <summary>
    ''' Taken from _lvi.Tag in LoadPayItem, edited in place by OK and then assigned back to
    ''' _lvi.Tag.
    ''' </summary>
    Dim _ea As EntityAttributes
    Dim _lvi As ListViewItem
    Dim Unit As String
    ''' <summary>
    ''' Not shown in any control; it is kept from load to OK so that the category path is written
    ''' back unchanged.
    ''' </summary>
    Dim CategoryPath As String

    ''' <summary>
    ''' Only stores the row; nothing is read from it until the Load event runs LoadPayItem.
    ''' </summary>
    Public Sub New(lvi As ListViewItem)
        InitializeComponent() 'Designer subroutine that formats the form.

        _lvi = lvi
    End Sub

    Private Sub frmEditPayitem_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' With auto-generation off, the grid uses its designer columns, and rows are added as
        ' string arrays in Name, Type, Locked, Value order.
        DataGridViewAdhocs.AutoGenerateColumns = False
        ' A combo cell whose value is not one of these names fails the grid's value check, which
        ' is why DataError is handled below.
        ColumnAdhocType.Items.AddRange({AdhocType.String.ToString, AdhocType.Numeric.ToString, AdhocType.Quantity.ToString, AdhocType.Unit.ToString, AdhocType.Remarks.ToString, AdhocType.Unknown.ToString})
        ' The Locked check column stores the strings "0" and "1", so an adhoc's Locked text shows
        ' as a tick only when it is one of these.
        ColumnAdhocLocked.FalseValue = "0"
        ColumnAdhocLocked.TrueValue = "1"

        DataGridViewAdhocs.AutoResizeColumns()

        TextBoxBlockLibrary.AutoCompleteCustomSource = BlockLibsAutoComplete
        TextBoxBlock.AutoCompleteCustomSource = BlocksAutoComplete

        ComboBoxMethodType.Items.Clear()
        ' The enum values are added themselves, and the combo shows their names, so setting or
        ' reading Text by name in LoadPayItem and OK selects the matching entry.
        ComboBoxMethodType.Items.Add(ComputeMethodEnum.Adhoc)
        ComboBoxMethodType.Items.Add(ComputeMethodEnum.Criteria)
        ComboBoxMethodType.Items.Add(ComputeMethodEnum.Equation)
        ComboBoxMethodType.Items.Add(ComputeMethodEnum.Standard)

        ' Runs last because it sets ComboBoxMethodType.Text, which needs the items above to be
        ' present.
        LoadPayItem()
    End Sub

    ''' <summary>
    ''' Column positions of the adhoc grid, in the same order as the arrays built in LoadPayItem and
    ''' Paste.
    ''' </summary>
    Private Enum cols As Integer
        Name = 0
        Type = 1
        Locked = 2
        Value = 3
    End Enum

    Public Sub LoadPayItem()
        _ea = _lvi.Tag

        ed_WriteMessage("Editing Pay Item """ & _ea.PayItem & """ - """ & _ea.Description & """.")

        ed_WriteMessage("Retrieving Icon.")
        ed_WriteMessage("One moment please...")
        ' Lets the queued messages and the form repaint before the icon lookup at the end of this
        ' method.
        Application.DoEvents()

        With _ea
            TextBoxItemID.Text = .PayItem
            TextBoxDescription.Text = .Description
            TextBoxComputeMethod.Text = .ComputeMethod
            TextBoxLayer.Text = .Layer
            TextBoxBlock.Text = .Block
            TextBoxBlockScale.Text = .BlockScale
            TextBoxBlockLibrary.Text = .BlockLibrary
            TextBoxQuantityFactor.Text = .QuantityFactor

            CategoryPath = .CategoryPath

            ' Numeric codes map as 0 Standard, 1 Criteria, 2 Equation, 3 Adhoc, the same mapping
            ' OK uses in reverse; any other code leaves the combo text as it was.
            Select Case .ComputeMethodType
                Case 3
                    ComboBoxMethodType.Text = ComputeMethodEnum.Adhoc.ToString
                Case 1
                    ComboBoxMethodType.Text = ComputeMethodEnum.Criteria.ToString
                Case 2
                    ComboBoxMethodType.Text = ComputeMethodEnum.Equation.ToString
                Case 0
                    ComboBoxMethodType.Text = ComputeMethodEnum.Standard.ToString
            End Select
        End With

        ' Cleared first so that the grid shows only this item's adhocs.
        DataGridViewAdhocs.Rows.Clear()

        If _ea.PayItem IsNot Nothing Then
            ' For example, a pay item of " 203-1 " appends " - 203-1" to the form's caption.
            Text = Text & " - " & _ea.PayItem.Trim
        End If

        If _ea.Adhocs IsNot Nothing Then
            For Each a As EntityAttributes.Adhoc In _ea.Adhocs
                ' A failing adhoc is logged and skipped, and the remaining adhocs still load.
                Try
                    Dim sValue As String = Unquote(a.Value)
                    ' A blank or whitespace-only Tag falls back to the unquoted Value.
                    If Trim(a.Tag) <> "" Then sValue = Unquote(a.Tag) 'If there's a Tag value, use that instead of Value.
                    Dim s() As String = {Unquote(a.Name), a.sType, a.Locked, sValue}
                    DataGridViewAdhocs.Rows.Add(s)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try
            Next
        End If

        ' Comes after the text boxes are filled because the lookup reads the block and library
        ' from them.
        PictureBoxBlockIcon.Image = getIconImage(TextBoxBlock.Text, TextBoxBlockLibrary.Text)

        ed_WriteMessage("Ready for edit.")
    End Sub

    ''' <summary>
    ''' Runs the same block/library icon lookup as LoadPayItem against whatever the text boxes hold
    ''' now.
    ''' </summary>
    Sub setIconImage()
        PictureBoxBlockIcon.Image = getIconImage(TextBoxBlock.Text, TextBoxBlockLibrary.Text)
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Try
            ' Clearing first lets the loop below add columns 1 to 4 fresh instead of appending to
            ' the old ones.
            _lvi.SubItems.Clear()

            _ea.PayItem = TextBoxItemID.Text
            _ea.Description = TextBoxDescription.Text
            ' The row key is the two strings joined with no separator, so "203-1" and "Excavation"
            ' give "203-1Excavation".
            _lvi.Name = _ea.PayItem & _ea.Description

            _ea.ComputeMethod = TextBoxComputeMethod.Text
            _ea.Layer = TextBoxLayer.Text
            _ea.Block = TextBoxBlock.Text
            _ea.BlockScale = TextBoxBlockScale.Text
            _ea.BlockLibrary = TextBoxBlockLibrary.Text
            _ea.QuantityFactor = TextBoxQuantityFactor.Text
            _ea.CategoryPath = CategoryPath


            ' If the text matches no method name, ComputeMethodType keeps its previous value.
            Select Case ComboBoxMethodType.Text
                Case ComputeMethodEnum.Adhoc.ToString
                    _ea.ComputeMethodType = 3
                Case ComputeMethodEnum.Criteria.ToString
                    _ea.ComputeMethodType = 1
                Case ComputeMethodEnum.Equation.ToString
                    _ea.ComputeMethodType = 2
                Case ComputeMethodEnum.Standard.ToString
                    _ea.ComputeMethodType = 0
            End Select

            _lvi.Tag = _ea
            _lvi.UseItemStyleForSubItems = False
            ' Columns are drawn subdued unless the entity links both an alternate and an original
            ' row.
            Dim ForeColor1 As Color = ForeColorSubdued
            If _ea.ListViewItemAlternate IsNot Nothing AndAlso _ea.ListViewItemOriginal IsNot Nothing Then
                ForeColor1 = ForeColorNormal
            End If

            ' Column 0 is the item's own text, and columns 1 to 4 are sub-items; all five are read
            ' from Attributes after the fields above were set.
            For c = 0 To 4

                If c = 0 Then
                    _lvi.Text = _ea.Attributes(c).Value
                    _lvi.BackColor = BackColorNormal
                    _lvi.ForeColor = ForeColor1
                Else
                    _lvi.SubItems.Add(_ea.Attributes(c).Value)
                    _lvi.SubItems(c).BackColor = BackColorData
                    _lvi.SubItems(c).ForeColor = ForeColor1
                End If

            Next

            '---- Adhocs:
            _ea.Adhocs = getAdhocsFromGrid(DataGridViewAdhocs)
            ' The adhocs just read from the grid replace the old list. One named "qf" in any case,
            ' after Unquote, overrides the quantity factor typed in the box.
            If _ea.Adhocs IsNot Nothing Then
                For Each a As EntityAttributes.Adhoc In _ea.Adhocs
                    If Unquote(a.Name).ToLower = "qf" Then
                        _ea.QuantityFactor = Unquote(a.Value)
                    End If
                Next
            End If
            ' Shows an overriding qf value in the box.
            If _ea.QuantityFactor <> TextBoxQuantityFactor.Text Then
                TextBoxQuantityFactor.Text = _ea.QuantityFactor
            End If

            _lvi.ImageIndex = SetIcon(_ea)

            ' Calls the main form's selection handler directly so that the displays that depend on
            ' the selected item refresh with the edited data.
            frmMain.ListView_SelectedIndexChanged(_lvi.ListView, New EventArgs)

            ' When the edit came from the filtered list, the matching item in the other list is
            ' rebuilt too, always in the normal colour.
            If _lvi.ListView.Name = lvFilteredPayitems.Name Then
                Dim lvi As ListViewItem = CType(_lvi.Tag, EntityAttributes).TextFilterListViewItem
                lvi.SubItems.Clear()

                lvi.Name = _lvi.Name
                lvi.Tag = _ea
                lvi.ImageIndex = _lvi.ImageIndex
                lvi.UseItemStyleForSubItems = False

                For c = 0 To 4
                    If c = 0 Then
                        lvi.Text = _ea.Attributes(c).Value
                        lvi.BackColor = BackColorNormal
                        lvi.ForeColor = ForeColorNormal
                    Else
                        lvi.SubItems.Add(_ea.Attributes(c).Value)
                        lvi.SubItems(c).BackColor = BackColorData
                        lvi.SubItems(c).ForeColor = ForeColorNormal
                    End If

                Next

            End If

            'If _lvi.Tag non-nothing, AND
            'If Alternate is different than the original, but not nothing
            'then edit Alternate. --- However, Tag.Alternate should also be edited
            If CType(_lvi.Tag, EntityAttributes).ListViewItemAlternate IsNot Nothing Then
                Dim lviAlternate As ListViewItem = CType(_lvi.Tag, EntityAttributes).ListViewItemAlternate
                ' The alternate link can point back to this same row; in that case the original
                ' row is the other copy to update.
                If lviAlternate.Equals(_lvi) Then lviAlternate = CType(_lvi.Tag, EntityAttributes).ListViewItemOriginal
                lviAlternate.SubItems.Clear()
                lviAlternate.Name = _lvi.Name
                For c = 0 To 4
                    If c = 0 Then
                        lviAlternate.Text = _ea.Attributes(c).Value
                        lviAlternate.BackColor = BackColorNormal
                        lviAlternate.ForeColor = ForeColorNormal
                    Else
                        lviAlternate.SubItems.Add(_ea.Attributes(c).Value)
                        lviAlternate.SubItems(c).BackColor = BackColorData
                        lviAlternate.SubItems(c).ForeColor = ForeColorNormal
                    End If
                Next
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        ' Runs even after an exception, so a failed save closes the form with only a log entry.
        Close()
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Rows kept between Copy and Paste; Paste reads their cell values when it runs.
    ''' </summary>
    Dim CopyRows As New List(Of DataGridViewRow)
    Private Sub ContextMenuStripFavoritesEdit_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripAdhocsEdit.Opening
        ' With no row selected, the menu does not open at all, so every command below has at least
        ' one selected row.
        If DataGridViewAdhocs.SelectedRows.Count = 0 Then
            e.Cancel = True
        End If

        If CopyRows.Count = 0 Then
            PasteToolStripMenuItem.Enabled = False
        Else
            PasteToolStripMenuItem.Enabled = True
        End If

    End Sub

    Private Sub InsertToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertToolStripMenuItem.Click
        Try
            With DataGridViewAdhocs
                ' InsertCopies takes the first selected row as both source and destination; for
                ' example, three selected rows starting at index 2 insert three copies of row 2 at
                ' index 2.
                Dim Start As Integer = New Selected(.SelectedRows.SyncRoot).First.Index
                .Rows.InsertCopies(Start, Start, .SelectedRows.Count)
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click
        Try
            For Each row As DataGridViewRow In DataGridViewAdhocs.SelectedRows
                DataGridViewAdhocs.Rows.Remove(row)
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        Try
            With DataGridViewAdhocs
                CopyRows.Clear()
                For Each I In New Selected(.SelectedRows).Items
                    CopyRows.Add(I.value)
                Next
                'Copy selection, and deselect rows:
                For Each thisRow As DataGridViewRow In .SelectedRows
                    ' Deselecting the rows after copying leaves the user to select a single paste
                    ' target.
                    thisRow.Selected = False
                Next
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click
        Try
            With DataGridViewAdhocs
                ' Zero selected rows cannot reach here because Opening cancels the menu, so
                ' exactly one target row remains.
                If .SelectedRows.Count > 1 Then
                    MsgBox("This command cannot be performed with multiple selections." & vbLf & vbLf &
                           "Select a single row and click the command again.", MsgBoxStyle.Exclamation, AppTitle)
                    Exit Sub
                End If
                For Each thisRow As DataGridViewRow In CopyRows
                    ' Each cell's value is turned into a string; an empty cell whose value is
                    ' Nothing throws, and the exception is caught and logged below.
                    Dim a() As String = {thisRow.Cells(0).Value.ToString, thisRow.Cells(1).Value.ToString, thisRow.Cells(2).Value.ToString, thisRow.Cells(3).Value.ToString}
                    ' Each insert goes at the target row's current index, which pushes the target
                    ' down. For example, with the target at 4 and two rows pasted, they land at 4
                    ' and 5 in copy order and the target ends at 6.
                    .Rows.Insert(.SelectedRows(0).Index, a)
                Next

                .SelectedRows(0).Selected = False

                '---- Select Pasted Lines
                Dim SelectedRowIndex As Integer = .CurrentRow.Index - CopyRows.Count
                ' The pasted rows sit directly above the current row, so selection starts
                ' CopyRows.Count rows above it.
                For Each CopyRow In CopyRows
                    .Rows(SelectedRowIndex).Selected = True
                    SelectedRowIndex += 1
                Next

            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub DataGridViewAdhocs_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridViewAdhocs.DataError
        ' Handling this event suppresses the grid's default error dialog for a bad cell value,
        ' such as a type name missing from the combo list.
        e.Cancel = False
    End Sub

    Private Sub TextBoxBlock_Validated(sender As Object, e As EventArgs) Handles TextBoxBlock.Validated
        Try
            ' The icon is refreshed when the block name is committed rather than on every
            ' keystroke.
            PictureBoxBlockIcon.Image = getIconImage(TextBoxBlock.Text, TextBoxBlockLibrary.Text)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub TextBoxItemID_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxItemID.KeyPress
    End Sub

    Private Sub TextBoxItemID_Leave(sender As Object, e As EventArgs) Handles TextBoxItemID.Leave
    End Sub

    Private Sub TextBoxItemID_LostFocus(sender As Object, e As EventArgs) Handles TextBoxItemID.LostFocus
    End Sub

    Private Sub TextBoxItemID_TextChanged(sender As Object, e As EventArgs) Handles TextBoxItemID.TextChanged
    End Sub

    Private Sub TextBoxItemID_Validated(sender As Object, e As EventArgs) Handles TextBoxItemID.Validated
    End Sub

    Private Sub TextBoxItemID_Validating(sender As Object, e As CancelEventArgs) Handles TextBoxItemID.Validating
    End Sub

    Private Sub CheckBoxListedinBOEDatabaseAsValid_CheckedChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub TextBoxBlock_TextChanged(sender As Object, e As EventArgs) Handles TextBoxBlock.TextChanged
        ' Fills in the block's library when the lookup finds one; an empty result keeps whatever
        ' library the user entered.
        Dim s As String = GetBlockLibrary(TextBoxBlock.Text)

        If s <> "" Then
            TextBoxBlockLibrary.Text = s
        End If
    End Sub
End Class

End Namespace
