' Edits one pay item, which is carried in the Tag of the ListViewItem passed to the constructor.
' On load, the form fills the combo and grid-column choices, and LoadPayItem then copies the
' item's EntityAttributes into the text boxes, the method-type combo and the ad hoc grid, and
' shows the block icon. OK writes the controls back into the attributes and rebuilds the item's
' five display columns. It also takes a "qf" ad hoc row as the quantity factor and mirrors the
' result onto the filtered-list copy and the alternate or original item when those exist. Grid
' copy and paste share the CopyRows list, which lasts for the life of the form.
Namespace EntityManagerCore
Public Class formEditPayItem

    ''' <summary>
    ''' Set from _lvi.Tag by LoadPayItem, updated from the controls on OK, and then stored back into
    ''' the tag.
    ''' </summary>
    Private _ea As EntityAttributes
    Private _lvi As ListViewItem
    Private Unit As String
    ''' <summary>
    ''' No control shows the category path, so it is held here from load until OK writes it back
    ''' unchanged.
    ''' </summary>
    Private CategoryPath As String
    ''' <summary>
    ''' Rows captured by the Copy menu item. Paste reads their cells at paste time, and while the
    ''' list is empty, Paste stays disabled.
    ''' </summary>
    Private CopyRows As New List(Of DataGridViewRow)

    ''' <summary>
    ''' Grid column order, which matches the four-element row arrays built in LoadPayItem and in
    ''' Paste.
    ''' </summary>
    Private Enum cols
        Name
        Type
        Locked
        Value
    End Enum

    ''' <summary>
    ''' Only stores the item; the form is filled later, in the Load handler.
    ''' </summary>
    Public Sub New(ByVal lvi As ListViewItem)
        InitializeComponent()
        _lvi = lvi
    End Sub

    ''' <summary>
    ''' The combo items are added before LoadPayItem runs, so the text it sets for the method type
    ''' matches one of the listed entries.
    ''' </summary>
    Private Sub frmEditPayitem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DataGridViewAdhocs.AutoGenerateColumns = False
        ' A row's type string must be one of these names; any other value makes the grid raise
        ' DataError, which is handled below.
        ColumnAdhocType.Items.AddRange(New Object() {AdhocType.String.ToString, AdhocType.Numeric.ToString, AdhocType.Quantity.ToString, AdhocType.Unit.ToString, AdhocType.Remarks.ToString, AdhocType.Unknown.ToString})
        ' The Locked check box cell holds the string "1" when checked and "0" when not.
        ColumnAdhocLocked.FalseValue = "0"
        ColumnAdhocLocked.TrueValue = "1"
        DataGridViewAdhocs.AutoResizeColumns()
        TextBoxBlockLibrary.AutoCompleteCustomSource = BlockLibsAutoComplete
        TextBoxBlock.AutoCompleteCustomSource = BlocksAutoComplete
        ComboBoxMethodType.Items.Clear()
        ComboBoxMethodType.Items.Add(moduleDatabase.ComputeMethodEnum.Adhoc)
        ComboBoxMethodType.Items.Add(moduleDatabase.ComputeMethodEnum.Criteria)
        ComboBoxMethodType.Items.Add(moduleDatabase.ComputeMethodEnum.Equation)
        ComboBoxMethodType.Items.Add(moduleDatabase.ComputeMethodEnum.Standard)
        LoadPayItem()
    End Sub

    Public Sub LoadPayItem()

        _ea = DirectCast(_lvi.Tag, EntityAttributes)

        ' Chr(34) wraps both values in double quotes, giving for example: Editing Pay Item "101" -
        ' "Fence".
        ed_WriteMessage("Editing Pay Item " & Chr(34) & _ea.PayItem & Chr(34) & " - " & Chr(34) & _ea.Description & Chr(34) & ".")
        ed_WriteMessage("Retrieving Icon.")
        ed_WriteMessage("One moment please...")
        ' Lets the queued messages show before the icon lookup at the end of this method runs.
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

            ' There is no Case Else, so a method type outside these four leaves the combo text as
            ' it was.
            Select Case .ComputeMethodType
                Case ComputeMethodEnum.Adhoc
                    ComboBoxMethodType.Text = moduleDatabase.ComputeMethodEnum.Adhoc.ToString
                Case ComputeMethodEnum.Criteria
                    ComboBoxMethodType.Text = moduleDatabase.ComputeMethodEnum.Criteria.ToString
                Case ComputeMethodEnum.Equation
                    ComboBoxMethodType.Text = moduleDatabase.ComputeMethodEnum.Equation.ToString
                Case ComputeMethodEnum.Standard
                    ComboBoxMethodType.Text = moduleDatabase.ComputeMethodEnum.Standard.ToString
            End Select
        End With

        ' Cleared first so that a second load does not duplicate the ad hoc rows.
        DataGridViewAdhocs.Rows.Clear()

        If Not IsNothing(_ea.PayItem) Then
            ' The title is appended to, not replaced, so each call adds another " - item" suffix.
            Me.Text &= " - " & _ea.PayItem.Trim
        End If

        Dim I As Integer = 0

        If Not IsNothing(_ea.Adhocs) Then
            For Each ah In _ea.Adhocs
                ' Each ad hoc is tried separately, so one bad entry is logged and skipped while
                ' the rest still load.
                Try
                    ' A tag that is non-blank after trimming replaces Value in the grid; a tag of
                    ' " " trims to empty, so the value is shown.
                    Dim AdhocValue As String = Unquote(ah.Value)
                    If Trim(ah.Tag) <> "" Then
                        AdhocValue = Unquote(ah.Tag)
                    End If
                    Dim row() As String = {Unquote(ah.Name), ah.sType, ah.Locked, AdhocValue}
                    DataGridViewAdhocs.Rows.Add(row)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                Catch ex As Exception
                    Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                End Try
            Next
        End If

        ' The icon is looked up from the block name and library now held in the text boxes.
        PictureBoxBlockIcon.Image = moduleBlocks.getIconImage(TextBoxBlock.Text, TextBoxBlockLibrary.Text)

        ed_WriteMessage("Ready for edit.")

    End Sub

    ''' <summary>
    ''' Refreshes the icon in the same way as the end of LoadPayItem, for use from outside the form.
    ''' </summary>
    Public Sub setIconImage()
        PictureBoxBlockIcon.Image = moduleBlocks.getIconImage(TextBoxBlock.Text, TextBoxBlockLibrary.Text)
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

        Try

            ' The subitems are cleared so the loop below rebuilds columns 1 to 4 and SubItems(x)
            ' lines up with Attributes(x).
            _lvi.SubItems.Clear()

            With _ea
                .PayItem = TextBoxItemID.Text
                .Description = TextBoxDescription.Text
                ' The item's Name is pay item and description joined with no separator, so "101"
                ' and "Fence" give "101Fence"; the mirrored items below copy this name.
                _lvi.Name = .PayItem & .Description
                .ComputeMethod = TextBoxComputeMethod.Text
                .Layer = TextBoxLayer.Text
                .Block = TextBoxBlock.Text
                .BlockScale = TextBoxBlockScale.Text
                .BlockLibrary = TextBoxBlockLibrary.Text
                .QuantityFactor = TextBoxQuantityFactor.Text
                .CategoryPath = CategoryPath

                ' The combo text is matched against the enum names; text matching none of them
                ' leaves ComputeMethodType unchanged.
                Select Case ComboBoxMethodType.Text
                    Case moduleDatabase.ComputeMethodEnum.Adhoc.ToString
                        .ComputeMethodType = ComputeMethodEnum.Adhoc
                    Case moduleDatabase.ComputeMethodEnum.Criteria.ToString
                        .ComputeMethodType = ComputeMethodEnum.Criteria
                    Case moduleDatabase.ComputeMethodEnum.Equation.ToString
                        .ComputeMethodType = ComputeMethodEnum.Equation
                    Case moduleDatabase.ComputeMethodEnum.Standard.ToString
                        .ComputeMethodType = ComputeMethodEnum.Standard
                End Select

            End With

            _lvi.Tag = _ea
            ' Without this, the subitem colors set below would be ignored in favour of the item's
            ' own style.
            _lvi.UseItemStyleForSubItems = False

            ' The text is drawn subdued unless both the alternate and the original item references
            ' are set.
            Dim fc As Color = ForeColorSubdued

            If Not _ea.ListViewItemAlternate Is Nothing AndAlso
                Not _ea.ListViewItemOriginal Is Nothing Then
                fc = ForeColorNormal
            End If

            ' Attributes(0) becomes the item text and Attributes(1) to (4) become subitems, so at
            ' least five attributes are read.
            For x As Integer = 0 To 4
                If x = 0 Then
                    _lvi.Text = _ea.Attributes(x).Value
                    _lvi.BackColor = BackColorNormal
                    _lvi.ForeColor = fc
                Else
                    _lvi.SubItems.Add(_ea.Attributes(x).Value)
                    _lvi.SubItems(x).BackColor = BackColorData
                    _lvi.SubItems(x).ForeColor = fc
                End If
            Next

            ' The grid rows replace the stored ad hocs. Any row named qf, compared
            ' case-insensitively after unquoting, overrides the quantity factor typed in the text
            ' box, and when there are several, the last one wins.
            _ea.Adhocs = getAdhocsFromGrid(DataGridViewAdhocs)

            If Not _ea.Adhocs Is Nothing Then
                For Each ah In _ea.Adhocs
                    If Unquote(ah.Name).ToLower = "qf" Then
                        _ea.QuantityFactor = Unquote(ah.Value)
                    End If
                Next
            End If

            ' Shows the factor taken from a qf row in the text box.
            If _ea.QuantityFactor <> TextBoxQuantityFactor.Text Then
                TextBoxQuantityFactor.Text = _ea.QuantityFactor
            End If

            ' SetIcon returns the image-list index that is then applied to the item.
            Dim ci As Integer = SetIcon(_ea)
            _lvi.ImageIndex = ci

            ' Runs the main form's selection handler directly, so views driven by the selection
            ' pick up the edit.
            frmMain.ListView_SelectedIndexChanged(_lvi.ListView, New System.EventArgs())

            ' When the edit was made in the filtered list, its linked TextFilterListViewItem gets
            ' the same name, tag, icon and columns, always in the normal colors.
            If _lvi.ListView.Name = lvFilteredPayitems.Name Then

                Dim lvi As ListViewItem = DirectCast(_lvi.Tag, EntityAttributes).TextFilterListViewItem

                lvi.SubItems.Clear()
                lvi.Name = _lvi.Name
                lvi.Tag = _ea
                lvi.ImageIndex = _lvi.ImageIndex
                lvi.UseItemStyleForSubItems = False

                For x As Integer = 0 To 4
                    If x = 0 Then
                        lvi.Text = _ea.Attributes(x).Value
                        lvi.BackColor = BackColorNormal
                        lvi.ForeColor = ForeColorNormal
                    Else
                        lvi.SubItems.Add(_ea.Attributes(x).Value)
                        lvi.SubItems(x).BackColor = BackColorData
                        lvi.SubItems(x).ForeColor = ForeColorNormal
                    End If
                Next

            End If

            ' Keeps the paired item in step. If the alternate is the item just edited, the
            ' original is updated instead, so the other copy receives the change; its Tag is not
            ' reassigned here.
            If Not DirectCast(_lvi.Tag, EntityAttributes).ListViewItemAlternate Is Nothing Then
                Dim lvi As ListViewItem = DirectCast(_lvi.Tag, EntityAttributes).ListViewItemAlternate
                If lvi.Equals(_lvi) Then lvi = DirectCast(_lvi.Tag, EntityAttributes).ListViewItemOriginal

                lvi.SubItems.Clear()
                lvi.Name = _lvi.Name
                lvi.ImageIndex = _lvi.ImageIndex

                For x As Integer = 0 To 4
                    If x = 0 Then
                        lvi.Text = _ea.Attributes(x).Value
                        lvi.BackColor = BackColorNormal
                        lvi.ForeColor = ForeColorNormal
                    Else
                        lvi.SubItems.Add(_ea.Attributes(x).Value)
                        lvi.SubItems(x).BackColor = BackColorData
                        lvi.SubItems(x).ForeColor = ForeColorNormal
                    End If
                Next
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        ' Reached after the catch blocks too, so the form closes whether or not the update
        ' finished.
        Me.Close()

    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The menu does not open when no row is selected, and Paste is enabled only once Copy has
    ''' filled CopyRows.
    ''' </summary>
    Private Sub ContextMenuStripFavoritesEdit_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripAdhocsEdit.Opening
        If DataGridViewAdhocs.SelectedRows.Count = 0 Then e.Cancel = True
        If CopyRows.Count = 0 Then
            PasteToolStripMenuItem.Enabled = False
        Else
            PasteToolStripMenuItem.Enabled = True
        End If
    End Sub

    Private Sub InsertToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertToolStripMenuItem.Click

        Try
            With DataGridViewAdhocs
                ' Inserts as many copies of the row at index ti as there are selected rows,
                ' placing them at ti; for example, 3 selected rows with ti = 2 give three copies
                ' of row 2 at positions 2 to 4.
                Dim ti As Integer = New Selected(.SelectedRows.SyncRoot).First.Index
                .Rows.InsertCopies(ti, ti, .SelectedRows.Count)
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        Try
            For Each row As DataGridViewRow In DataGridViewAdhocs.SelectedRows
                DataGridViewAdhocs.Rows.Remove(row)
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        Try
            With DataGridViewAdhocs
                ' A new copy replaces the previous one, and the source rows are deselected
                ' afterwards.
                CopyRows.Clear()
                Dim cl As New Selected(.SelectedRows)
                For Each row In cl.Items
                    CopyRows.Add(row.value)
                Next
                For Each row As DataGridViewRow In .SelectedRows
                    row.Selected = False
                Next
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click
        Try
            With DataGridViewAdhocs
                ' Paste needs a single target row, whose position anchors both the insert and the
                ' reselect below.
                If .SelectedRows.Count > 1 Then
                    Dim msg As String = "This command cannot be performed with multiple selections." & vbLf & vbLf & "Select a single row and click the command again."
                    MsgBox(msg, vbExclamation, AppTitle)
                    Exit Sub
                End If
                For Each r As DataGridViewRow In CopyRows
                    ' A cell with no value is pasted as an empty string, so every copied row is
                    ' inserted.
                    Dim row() As String = {Convert.ToString(r.Cells(0).Value), Convert.ToString(r.Cells(1).Value), Convert.ToString(r.Cells(2).Value), Convert.ToString(r.Cells(3).Value)}
                    ' Each insert at the selected row's index pushes that row down, so the copies
                    ' land above it in copy order; for example, with the target at 4 and two
                    ' copied rows, the copies take 4 and 5 and the target moves to 6.
                    .Rows.Insert(.SelectedRows(0).Index, row)
                Next
                .SelectedRows(0).Selected = False
                ' Steps back from the current row by the number pasted to reach the first copy, so
                ' in the example 6 - 2 = 4, and rows 4 and 5 are selected.
                Dim i As Integer = .CurrentRow.Index - CopyRows.Count
                For Each r As DataGridViewRow In CopyRows
                    .Rows(i).Selected = True
                    i += 1
                Next
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    Private Sub DataGridViewAdhocs_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridViewAdhocs.DataError
        ' Handling this event stops the grid's default error dialog, for example for a type string
        ' that is not in the column's list.
        e.Cancel = False
    End Sub

    Private Sub TextBoxBlock_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxBlock.Validated
        Try
            ' Validated fires after the user leaves the block box, so the icon follows the final
            ' block name.
            Me.PictureBoxBlockIcon.Image = moduleBlocks.getIconImage(Me.TextBoxBlock.Text, Me.TextBoxBlockLibrary.Text)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.Error($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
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

    Private Sub TextBoxItemID_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxItemID.Validating
    End Sub

    Private Sub CheckBoxListedinBOEDatabaseAsValid_CheckedChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub TextBoxBlock_TextChanged(sender As Object, e As EventArgs) Handles TextBoxBlock.TextChanged

        ' Looks up the library for the typed block name. An empty result keeps whatever library
        ' text is already entered, so a manual entry is not wiped while typing.
        Dim sBlk As String = moduleBlocks.GetBlockLibrary(TextBoxBlock.Text)

        If sBlk <> "" Then
            TextBoxBlockLibrary.Text = sBlk
        End If

    End Sub
End Class
End Namespace
