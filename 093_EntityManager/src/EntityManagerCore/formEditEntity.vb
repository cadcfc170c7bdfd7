' Shows and edits the pay-item data stored in one drawing entity's extended data, then writes the
' changes back to the entity. The constructor only stores the result buffer, object id and
' pay-item list. The Load handler fills the fixed lists and calls LoadEntity, which rebuilds the
' pay-item combo, reads the attributes for the chosen item and fills the text boxes and the adhoc
' grid. Picking another pay item calls LoadEntity again with the same buffer and id. Apply gathers
' the fields into a new EntityAttributes and either removes that item or appends it, optionally as
' primary, then reloads the item list from frmMain.
Imports System.ComponentModel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports EntityManagerCore.Main
Imports EntityManagerCore.moduleDatabase
Imports EntityManagerCore.moduleMain
Imports EntityManagerCore.MyDatabase
Imports EntityManagerCore.UtilityMacros
Imports EntityManagerCore.XData_Reading
Imports PELTELIN.CADD.Standards.utilityBlocks

Namespace EntityManagerCore
Public Class formEditEntity

    ''' <summary>
    ''' Extended data of the entity being edited. ButtonApply_Click replaces it with the buffer
    ''' returned by the remove or append call, so later reloads read the updated data.
    ''' </summary>
    Private rb As ResultBuffer
    Private id As ObjectId
    Private PayItem As String
    ''' <summary>
    ''' Pay-item names attached to the entity. They are reloaded from frmMain.RefreshProperties
    ''' after each Apply.
    ''' </summary>
    Private PayItems As Collection
    ''' <summary>
    ''' Form caption captured once on load, so each LoadEntity call appends the Id suffix to the
    ''' original text instead of stacking suffixes.
    ''' </summary>
    Private Header As String
    Private Unit As String
    ''' <summary>
    ''' Taken from the loaded attributes and written back unchanged on Apply, since no control edits
    ''' it.
    ''' </summary>
    Private CategoryPath As String
    ''' <summary>
    ''' Set from the loaded attributes and from the alignment combo, then saved on Apply.
    ''' </summary>
    Private AlignmentName As String

    ''' <summary>
    ''' Rows captured by Copy. Paste reads their cell values and builds new rows from them.
    ''' </summary>
    Private CopyRows As New List(Of DataGridViewRow)
    ''' <summary>
    ''' Stays True until LoadAlignmentComboBoxes finishes, so selection changes raised while that
    ''' combo is being filled do not overwrite AlignmentName with the first list entry.
    ''' </summary>
    Private LoadingAlignments As Boolean = True

    ''' <summary>
    ''' Cell order of the adhoc grid. Paste indexes cells by these values, so they must match the
    ''' grid's column order and the row arrays built in LoadEntity.
    ''' </summary>
    Private Enum cols
        Name
        Type
        Locked
        Value
    End Enum

    ''' <summary>
    ''' Only stores the arguments; nothing is read into the controls until the Load event.
    ''' </summary>
    Public Sub New(_rb As ResultBuffer, _id As ObjectId, Optional _payItem As String = "", Optional _payItems As Collection = Nothing)
        ' This call is required by the designer.
        InitializeComponent()
        rb = _rb
        id = _id
        PayItem = _payItem
        PayItems = _payItems
    End Sub

    ''' <summary>
    ''' Order matters here. LoadEntity tries to select AlignmentName before the alignment combo has
    ''' any items, so the name is applied again once LoadAlignmentComboBoxes has filled the list.
    ''' </summary>
    Private Sub formEditEntity_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' for datagridview paste custom code
        DataGridViewAdhocs.AutoGenerateColumns = False

        ColumnAdhocType.Items.AddRange(AdhocType.String.ToString, AdhocType.Numeric.ToString,
                                       AdhocType.Quantity.ToString, AdhocType.Unit.ToString,
                                       AdhocType.Remarks.ToString, AdhocType.Unknown.ToString)

        ' The Locked check box reads and writes the text "0" and "1", matching the string cells
        ' added from row arrays in LoadEntity and Paste.
        ColumnAdhocLocked.FalseValue = "0"
        ColumnAdhocLocked.TrueValue = "1"

        DataGridViewAdhocs.AutoResizeColumns()
        ComboBoxPayItems.AutoCompleteCustomSource = PayitemsAutoComplete
        TextBoxItemID.AutoCompleteCustomSource = PayitemsAutoComplete

        TextBoxBlockLibrary.AutoCompleteCustomSource = BlockLibsAutoComplete
        TextBoxBlock.AutoCompleteCustomSource = BlocksAutoComplete

        Header = Me.Text

        ' Items are enum values, but LoadEntity and Apply match them by their names through
        ' ComboBoxMethodType.Text.
        ComboBoxMethodType.Items.Clear()
        ComboBoxMethodType.Items.Add(ComputeMethodEnum.Adhoc)
        ComboBoxMethodType.Items.Add(ComputeMethodEnum.Criteria)
        ComboBoxMethodType.Items.Add(ComputeMethodEnum.Equation)
        ComboBoxMethodType.Items.Add(ComputeMethodEnum.Standard)

        LoadEntity(rb, id, PayItem, PayItems)
        LoadAlignmentComboBoxes()
        SetAlignmentComboBoxName(AlignmentName)
    End Sub

    ''' <summary>
    ''' Rebuilds every control for one pay item of the entity. Clearing or setting ComboBoxPayItems
    ''' can raise its SelectedIndexChanged handler, which calls back into this method. The static
    ''' flag makes that nested call return at once, so the outer call finishes the load.
    ''' </summary>
    Sub LoadEntity(_rb As ResultBuffer, _id As ObjectId, _payItem As String, Optional _payItems As Collection = Nothing)
        Static RecursionFlag As Boolean = False

        If RecursionFlag = True Then
            Exit Sub
        End If

        Try
            RecursionFlag = True

            rb = _rb
            id = _id
            PayItem = _payItem
            PayItems = _payItems

            ' For example, a Header of "Edit" gives a caption of "Edit [Id12345]", using the
            ' entity's old id pointer as a 64-bit number.
            Me.Text = Header & " [Id" & id.OldIdPtr.ToInt64.ToString & "]"

            ' The list is rebuilt from PayItems, skipping names that are blank after trimming and
            ' names already present.
            ComboBoxPayItems.Items.Clear()
            Dim item As String
            If PayItems IsNot Nothing Then
                For Each item In PayItems
                    If Trim(item) <> "" Then
                        If Not ComboBoxPayItems.Items.Contains(item) Then
                            ComboBoxPayItems.Items.Add(item)
                        End If
                    End If
                Next
            End If

            ' Add current payitem if not already in list
            If Not ComboBoxPayItems.Items.Contains(PayItem) Then
                ComboBoxPayItems.Items.Add(PayItem)
            End If
            ComboBoxPayItems.Text = PayItem

            ' Attributes for this one pay item are read from the entity's buffer. isInDB reports
            ' whether the pay-items database also holds a matching item.
            Dim e_a As EntityAttributes = New EntityAttributes(True).LoadAttributesFromXData(rb, PayItem)
            Dim isInDB As Boolean = FindByItemData(e_a, False)

            ButtonAddToDatabase.Enabled = False

            ' If the entity's data has no entry for this item but the database does, the database
            ' values are shown instead. If the entity has the item but the database does not, the
            ' user is warned and the Add button is enabled.
            If e_a.PayItem = Nothing Then

                If isInDB = True Then

                    Try
                        ' If reading the Tag fails, the empty Catch keeps e_a as it was read from
                        ' the extended data.
                        e_a = SelectedPayitem.Tag
                        ' Get original extention data for loaded entity
                        ed_WriteMessage("Using data for """ & PayItem & """ found in pay items database.")
                        ToolStripStatusLabel1.Text = "Using data for """ & PayItem & """ found in pay items database."
                    Catch
                    End Try

                End If

            Else

                If isInDB = False Then

                    Beep()
                    ButtonAddToDatabase.Enabled = True
                    ed_WriteMessage("Item """ & PayItem & """ not found in pay items database.")
                    ToolStripStatusLabel1.Text = "Item """ & PayItem & """ not found in pay items database."

                End If

            End If

            With e_a
                TextBoxItemID.Text = .PayItem
                TextBoxDescription.Text = .Description
                TextBoxComputeMethod.Text = .ComputeMethod
                TextBoxLayer.Text = .Layer
                TextBoxBlock.Text = .Block
                TextBoxBlockScale.Text = .BlockScale
                TextBoxBlockLibrary.Text = .BlockLibrary
                TextBoxQuantityFactor.Text = .QuantityFactor
                CategoryPath = .CategoryPath
                AlignmentName = .AlignmentName
                SetAlignmentComboBoxName(AlignmentName)

                ' The stored codes map as 0 Standard, 1 Criteria, 2 Equation and 3 Adhoc. Any
                ' other code leaves the combo showing the previous item's method.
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

            ' Populate Adhocs tab
            DataGridViewAdhocs.Rows.Clear()
            Dim i = 0
            ' Names and values are unquoted for display. A failing adhoc is logged and skipped,
            ' and the rest are still added.
            If e_a.Adhocs IsNot Nothing Then
                For Each adhoc As EntityAttributes.Adhoc In e_a.Adhocs
                    Try
                        Dim row() As String = New String() _
                            {Unquote(adhoc.Name), adhoc.sType, adhoc.Locked, Unquote(adhoc.Value)}
                        DataGridViewAdhocs.Rows.Add(row)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Catch ex As Exception
                        Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    End Try
                Next
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        ' The flag is reset outside the Try, so a logged exception cannot leave it set and block
        ' all later loads.
        RecursionFlag = False

    End Sub

    Private Sub formEditEntity_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the drawing highlight when the form closes.
        Unhighlight()
    End Sub

    ''' <summary>
    ''' Builds a fresh EntityAttributes from the controls and the stored CategoryPath and
    ''' AlignmentName. It then removes or appends that item on the entity, moves the entity's layer
    ''' if the item becomes primary, and reloads the pay-item list.
    ''' </summary>
    Private Sub ButtonApply_Click(sender As Object, e As EventArgs) Handles ButtonApply.Click
        Try
            Dim _NewEntity As New EntityAttributes
            With _NewEntity

                ' A blank item ID puts back the original name and stops before anything is
                ' written.
                If TextBoxItemID.Text.Trim = "" Then
                    Beep()
                    TextBoxItemID.Text = PayItem
                    ed_WriteMessage("Missing pay item name, reset to original.")
                    ToolStripStatusLabel1.Text = "Missing pay item name, reset to original."
                    Exit Sub
                Else
                    .PayItem = TextBoxItemID.Text
                End If

                .Description = TextBoxDescription.Text
                .ComputeMethod = TextBoxComputeMethod.Text
                .Layer = TextBoxLayer.Text
                .Block = TextBoxBlock.Text
                .BlockScale = TextBoxBlockScale.Text
                .BlockLibrary = TextBoxBlockLibrary.Text
                .QuantityFactor = TextBoxQuantityFactor.Text
                .CategoryPath = CategoryPath
                .AlignmentName = AlignmentName

                ' Standard is saved as ComputeMethod.Undefined, which LoadEntity reads back as
                ' code 0. Text matching no case leaves the default of the new object.
                Select Case ComboBoxMethodType.Text
                    Case ComputeMethodEnum.Adhoc.ToString
                        .ComputeMethodType = DatabaseEnums.ComputeMethod.Adhoc
                    Case ComputeMethodEnum.Criteria.ToString
                        .ComputeMethodType = DatabaseEnums.ComputeMethod.Criteria
                    Case ComputeMethodEnum.Equation.ToString
                        .ComputeMethodType = DatabaseEnums.ComputeMethod.Equation
                    Case ComputeMethodEnum.Standard.ToString
                        .ComputeMethodType = DatabaseEnums.ComputeMethod.Undefined
                End Select

                .Adhocs = getAdhocsFromGrid(DataGridViewAdhocs)

                'Load e_a data
                Dim e_a = moduleLoadSinglePayitemData.LoadSinglePayitemDataX(_NewEntity)
                If _NewEntity.QuantityFactor <> TextBoxQuantityFactor.Text Then TextBoxQuantityFactor.Text = _NewEntity.QuantityFactor

                'Check Primary/Normal/Remove selection
                Dim RemoveItem As Boolean = ComboBoxPayItemOptions.Text = "Remove"
                ' Primary only takes effect for an item not already at index 0. For example,
                ' choosing Primary while the first item is selected appends it as normal.
                Dim SetAsPrimary As Boolean = ComboBoxPayItemOptions.Text = "Primary" And
                                              ComboBoxPayItems.SelectedIndex <> 0
                ' The new item's layer is recorded before AppendDataToObjects and
                ' MoveEntitiesToCurrentLayer run.
                If SetAsPrimary = True Then isCurrentPayItemLayername = _NewEntity.Layer

                If RemoveItem = True Then

                    rb = RemoveDataFromObjects(doc, _NewEntity, e_a, id)

                    ' Only when the returned buffer is disposed is the extended data under the
                    ' three registered application names stripped from the entity.
                    If rb.IsDisposed Then
                        Dim appNames() As String = {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                        If RemoveXData(id, doc, appNames) Then
                            ed_WriteMessage("Pay item data removed from entity.")
                        Else
                            ed_WriteMessage("Failed to remove pay item data from entity.")
                        End If
                    End If

                Else

                    ' Every name in the combo is passed to the append, including names typed in
                    ' but not yet saved.
                    Dim e_AllPayitems As List(Of String) = New List(Of String)
                    For Each item As String In ComboBoxPayItems.Items
                        e_AllPayitems.Add(item)
                    Next

                    rb = AppendDataToObjects(doc, _NewEntity, e_a, id, e_AllPayitems, SetAsPrimary)

                    If SetAsPrimary Then
                        If MoveEntitiesToCurrentLayer(id) = False Then
                            ed_WriteMessage("Failed to update entity's layer to " & _
                                            isValidLayerLayername &
                                            ". Entity may be on wrong layer.")
                        End If
                    End If

                End If

                ' Reload properties
                PayItems = frmMain.RefreshProperties(Nothing, True)
                ' Update combobox and selectindex to zero with primary
                If RemoveItem = True Or SetAsPrimary = True Then
                    ComboBoxPayItems.Items.Clear()
                    For Each item As String In PayItems
                        If Trim(item) <> "" Then
                            PayItem = item
                            ' This local id is the combo index and hides the entity's ObjectId
                            ' field inside this block.
                            Dim id As Integer = ComboBoxPayItems.Items.Add(PayItem)
                            ComboBoxPayItems.SelectedItem = ComboBoxPayItems.Items(id)
                            Exit For
                        End If
                    Next
                    ComboBoxPayItems.SelectedItem = ComboBoxPayItems.Items(0)
                End If
            End With

            ed_WriteMessage("Pay item processing complete for """ & _NewEntity.PayItem & """.")
            ToolStripStatusLabel1.Text = "Pay Item processing complete for " & _NewEntity.PayItem

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub ButtonZoomTo_Click(sender As Object, e As EventArgs) Handles ButtonZoomTo.Click
        frmMain.DisplayObjectExtents(id, 2)
    End Sub

    ''' <summary>
    ''' The menu is suppressed when no grid row is selected. Paste is enabled only once Copy has
    ''' stored rows.
    ''' </summary>
    Private Sub ContextMenuStripFavoritesEdit_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripAdhocsEdit.Opening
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
                Dim index As Integer = New Selected(.SelectedRows.SyncRoot).First.Index
                ' Inserts as many copies of the row at index as there are selected rows, at that
                ' same index. For example, two selected rows starting at 4 put two copies of row 4
                ' at positions 4 and 5.
                .Rows.InsertCopies(index, index, .SelectedRows.Count)
            End With

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click
        Try
            For Each gridrow As DataGridViewRow In DataGridViewAdhocs.SelectedRows
                DataGridViewAdhocs.Rows.Remove(gridrow)
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the selected rows and then clears the selection, because Paste needs exactly one
    ''' selected row as its target.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click

        Try
            With DataGridViewAdhocs
                CopyRows.Clear()

                Dim selected As Selected = New Selected(.SelectedRows)
                For Each item In selected.Items
                    CopyRows.Add(item.value)
                Next

                For Each gridrow As DataGridViewRow In .SelectedRows
                    gridrow.Selected = False
                Next

            End With

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Each copied row is inserted at the target's current index, which pushes the target down each
    ''' time. For example, with the target at 3 and copies A and B, A goes to 3 and the target moves
    ''' to 4, then B goes to 4 and the target moves to 5. The copies keep their order above the
    ''' target. With no row selected, Item(0) throws and the Catch logs it.
    ''' </summary>
    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click

        Try
            With DataGridViewAdhocs
                If .SelectedRows.Count > 1 Then
                    Dim Msg As String = "This command cannot be performed with multiple selections." & vbLf & vbLf &
                                        "Select a single row and click the command again."
                    MsgBox(Msg, MsgBoxStyle.Exclamation, AppTitle)
                    Exit Sub
                End If

                For Each gridrow As DataGridViewRow In CopyRows
                    Dim rowArray() As String = New String() _
                            {gridrow.Cells(cols.Name).Value.ToString, gridrow.Cells(cols.Type).Value.ToString,
                             gridrow.Cells(cols.Locked).Value.ToString, gridrow.Cells(cols.Value).Value.ToString}
                    .Rows.Insert(.SelectedRows.Item(0).Index, rowArray)
                Next

                .SelectedRows.Item(0).Selected = False
                ' Selects the pasted block by counting back from the current row. For example, a
                ' current row of 5 and two copies selects rows 3 and 4.
                Dim x As Integer = (.CurrentRow.Index) - CopyRows.Count
                For Each gridrow As DataGridViewRow In CopyRows
                    .Rows(x).Selected = True
                    x += 1
                Next
            End With

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Handling this event stops the grid from showing its own error dialog for a bad cell value,
    ''' such as a type not in the column's list.
    ''' </summary>
    Private Sub DataGridViewAdhocs_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) _
        Handles DataGridViewAdhocs.DataError
        e.Cancel = False
    End Sub

    Private Sub ComboBoxPayItems_SelectedValueChanged(sender As Object, e As EventArgs) _
        Handles ComboBoxPayItems.SelectedValueChanged
        ComboBoxPayItems_AddPayItem(sender, e)
    End Sub

    Private Sub ComboBoxPayItems_KeyUp(sender As Object, e As KeyEventArgs) Handles ComboBoxPayItems.KeyUp
        If e.KeyCode = Keys.Enter Then
            ComboBoxPayItems_AddPayItem(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Used when a selection is made or Enter is pressed. A typed name is added if it is new and
    ''' then selected, which raises SelectedIndexChanged and loads that item.
    ''' </summary>
    Private Sub ComboBoxPayItems_AddPayItem(sender As Object, e As EventArgs)
        If Not ComboBoxPayItems.Items.Contains(ComboBoxPayItems.Text) Then _
            ComboBoxPayItems.Items.Add(ComboBoxPayItems.Text)
        ComboBoxPayItems.SelectedItem = ComboBoxPayItems.Text
    End Sub

    ''' <summary>
    ''' Reloads the form for the chosen item, using the same buffer and id. Index 0 is treated as
    ''' the primary item, and the options combo is disabled when there are fewer than two items.
    ''' </summary>
    Private Sub ComboBoxPayItems_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles ComboBoxPayItems.SelectedIndexChanged
        Try
            Dim ComboBoxPayItem As ComboBox = CType(sender, ComboBox)
            Dim _PayItem As String = Trim(ComboBoxPayItems.SelectedItem)
            LoadEntity(rb, id, _PayItem, PayItems)

            'Move properties pay item to top of treeview
            frmMain.PropertiesPayitemToTop(_PayItem)

            ' Normal and Primary options
            If ComboBoxPayItems.SelectedIndex = 0 Then
                ComboBoxPayItemOptions.Text = "Primary"
            Else
                ComboBoxPayItemOptions.Text = "Normal"
            End If

            If ComboBoxPayItems.Items.Count < 2 Then
                ComboBoxPayItemOptions.Enabled = False
            Else
                ComboBoxPayItemOptions.Enabled = True
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub

    Private Sub ButtonAddToDatabase_Click(sender As Object, e As EventArgs) Handles ButtonAddToDatabase.Click
        Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowAlertDialog("Not yet implemented")
    End Sub

    ''' <summary>
    ''' Remove disables every editing control, so only the removal is applied. On the first item,
    ''' which is the primary one, choosing Normal or Remove is switched back to Primary.
    ''' </summary>
    Private Sub ComboBoxPayItemOptions_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles ComboBoxPayItemOptions.SelectedIndexChanged

        Dim RemoveOption As Boolean = ComboBoxPayItemOptions.Text = "Remove"
        TextBoxItemID.Enabled = Not RemoveOption
        TextBoxDescription.Enabled = Not RemoveOption
        ComboBoxMethodType.Enabled = Not RemoveOption
        TextBoxComputeMethod.Enabled = Not RemoveOption
        TextBoxLayer.Enabled = Not RemoveOption
        TextBoxBlock.Enabled = Not RemoveOption
        TextBoxBlockScale.Enabled = Not RemoveOption
        TextBoxBlockLibrary.Enabled = Not RemoveOption
        TextBoxQuantityFactor.Enabled = Not RemoveOption
        DataGridViewAdhocs.Enabled = Not RemoveOption
        ComboBoxAlignmentSelection.Enabled = Not RemoveOption
        ButtonSelectAlignment.Enabled = Not RemoveOption

        'Primary check
        If ComboBoxPayItems.SelectedItem = ComboBoxPayItems.Items(0) Then
            If ComboBoxPayItemOptions.Text = "Normal" Or RemoveOption = True Then
                ComboBoxPayItemOptions.Text = "Primary"
                Beep()
                ToolStripStatusLabel1.Text = "Select pay item to change to Primary first"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the block library from the block name only when the lookup returns a non-empty result.
    ''' Otherwise the typed library is left alone.
    ''' </summary>
    Private Sub TextBoxBlock_TextChanged(sender As Object, e As EventArgs) Handles TextBoxBlock.TextChanged
        Dim blockibrary As String = GetBlockLibrary(TextBoxBlock.Text)
        If blockibrary <> "" Then TextBoxBlockLibrary.Text = blockibrary
    End Sub

    ''' <summary>
    ''' Fills the alignment combo and selects the first entry. With an empty list, setting index 0
    ''' throws and the Catch logs it. LoadingAlignments is still cleared afterwards.
    ''' </summary>
    Public Sub LoadAlignmentComboBoxes()
        Try
            Dim AlignmentItems As List(Of AlignmentData) = AlignmentUtilities.GetComboBoxAlignmentData()

            ComboBoxAlignmentSelection.Items.Clear()

            For Each alignmentitem As AlignmentData In AlignmentItems
                ComboBoxAlignmentSelection.Items.Add(alignmentitem)
            Next

            With ComboBoxAlignmentSelection
                .DisplayMember = "Name"
                .SelectedIndex = 0
            End With

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        LoadingAlignments = False
    End Sub

    Private Sub SetAlignmentComboBoxName(name As String)
        Try
            ' FindStringExact ignores case and returns -1 when nothing matches, which clears the
            ' selection.
            ComboBoxAlignmentSelection.SelectedIndex = ComboBoxAlignmentSelection.FindStringExact(name)
        Catch ex As Exception
            MessageBox.Show("Error Message: " & ex.Message, "btnSelectExtentsAlignment_Click", MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ComboBoxAlignmentSelection_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles ComboBoxAlignmentSelection.SelectedIndexChanged
        ' Skipped while the list is loading. Otherwise AlignmentName follows the displayed text,
        ' which Apply saves.
        If LoadingAlignments Then Exit Sub
        AlignmentName = ComboBoxAlignmentSelection.Text
    End Sub

    ''' <summary>
    ''' Lets the user pick an alignment in the drawing. A name not already listed is added as a
    ''' plain string and selected. The Alignment object is disposed once its name has been read.
    ''' </summary>
    Private Sub ButtonSelectAlignment_Click(sender As Object, e As EventArgs) Handles ButtonSelectAlignment.Click
        Try
            Dim Alignment As Alignment = AlignmentUtilities.SelectAlignment()

            If Alignment IsNot Nothing Then
                Dim index As Integer = ComboBoxAlignmentSelection.FindStringExact(Alignment.Name)
                If index >= 0 Then
                    ComboBoxAlignmentSelection.SelectedIndex = index
                Else
                    index = ComboBoxAlignmentSelection.Items.Add(Alignment.Name)
                    ComboBoxAlignmentSelection.SelectedIndex = index
                End If
                Alignment.Dispose()
            End If

        Catch ex As Exception
            MessageBox.Show("Error Message: " & ex.Message, "btnSelectExtentsAlignment_Click", MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
