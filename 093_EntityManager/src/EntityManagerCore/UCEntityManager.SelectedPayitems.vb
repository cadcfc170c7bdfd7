' Keeps the panel's list of chosen pay items and its list of an entity's XData properties.
' RefreshPayitems copies picked rows from another pay item list into ListViewSelectedPayitems, and
' the context menu handlers reorder, remove or clear those rows or queue append and replace
' commands. RefreshProperties reads the current object's XData, or a given ResultBuffer, and keeps
' only four application names via FilterXDataAppsItems. It then fills ListViewProperties and
' returns the shared PayItems collection. FilterXDataAppsItems also refills ComboBoxRegAppNames,
' whose change event calls RefreshProperties again. Option Compare Text makes the = and Select
' Case string tests below ignore case.
Option Compare Text

Imports System.ComponentModel

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Finds the clicked row's counterpart and selects it. The first path selects the row's
    ''' TextFilterListViewItem after showing lvPayitems. The fallback searches by the row's
    ''' EntityAttributes or by its text.
    ''' </summary>
    Private Sub ListViewSelectedPayitems_MouseClick(sender As Object, e As MouseEventArgs) Handles ListViewSelectedPayitems.MouseClick
        ' Only the left button acts; other buttons return at once.
        If e.Button <> MouseButtons.Left Then Exit Sub
        Try
            ' A click on empty space ends in the catch below.
            Dim ls1 As ListViewItem = TryCast(ListViewSelectedPayitems.GetItemAt(e.X, e.Y).Tag, EntityAttributes)?.TextFilterListViewItem
            If ls1 IsNot Nothing Then
                ' Swaps the filtered list for the full one so the matched item can be shown.
                If lvPayitems.Visible = False Then
                    lvPayitems.Visible = True
                    lvFilteredPayitems.Visible = False
                End If
                ' Clears earlier picks so only the matched item ends up selected.
                lvPayitems.SelectedItems.Clear()
                ls1.EnsureVisible()
                ls1.Selected = True
            Else
                ' Reached when the tag is not EntityAttributes or has no TextFilterListViewItem,
                ' since ?. gives Nothing in either case.
                ls1 = ListViewSelectedPayitems.GetItemAt(e.X, e.Y)
                If ls1 IsNot Nothing Then
                    Dim ea1 As EntityAttributes = TryCast(ls1.Tag, EntityAttributes)
                    If ea1 IsNot Nothing Then
                        FindByItemData(ea1, False)
                    Else
                        FindByItemID(ls1.Text, False, 0)
                    End If
                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Selects and scrolls to the top the first property row whose name column contains the PayItem
    ''' name and whose value equals the argument, both sides trimmed. A blank argument does nothing,
    ''' and the loop stops at the first match.
    ''' </summary>
    Public Sub PropertiesPayitemToTop(_payItem As String)
        If Trim(_payItem) <> "" Then
            Try
                For Each itm As ListViewItem In ListViewProperties.Items
                    'Search within all XData to be sure that PayItem atribute exists
                    If InStr(itm.SubItems(0).Text, PayitemCol.PayItem.ToString, CompareMethod.Text) Then
                        If Trim(itm.SubItems(1).Text) = Trim(_payItem) Then
                            itm.Selected = True
                            itm.EnsureVisible()
                            ListViewProperties.TopItem = itm
                            ListViewProperties.TopItem = itm
                            Exit Sub
                        End If
                    End If
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' After removal the draw checkbox is turned off and disabled if no row is left or none is
    ''' checked.
    ''' </summary>
    Private Sub RemovePayitemToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemRemovePayitem.Click
        For Each itm In ListViewSelectedPayitems.SelectedItems
            itm.remove()
        Next
        ' The checkbox handler reads CheckedItems(0), so it must not stay usable without a checked
        ' row.
        If ListViewSelectedPayitems.Items.Count < 1 OrElse ListViewSelectedPayitems.CheckedItems.Count < 1 Then
            CheckBoxDrawWithCheckedPayItems.Checked = False
            CheckBoxDrawWithCheckedPayItems.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' An empty list leaves nothing to draw with, so the checkbox is reset as well.
    ''' </summary>
    Private Sub ClearListToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearListToolStripMenuItem.Click
        ListViewSelectedPayitems.Items.Clear()
        CheckBoxDrawWithCheckedPayItems.Checked = False
        CheckBoxDrawWithCheckedPayItems.Enabled = False
    End Sub

    ''' <summary>
    ''' Moves the selected row to the top by cloning it, removing the original and inserting the
    ''' clone at index 0. With no selection, SelectedItems(0) throws and the error is only logged;
    ''' the Opening handler enables this item only for exactly one selected row.
    ''' </summary>
    Private Sub MoveTopToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemMoveTop.Click
        Try
            Dim lvi1 As ListViewItem = ListViewSelectedPayitems.SelectedItems(0).Clone
            ListViewSelectedPayitems.SelectedItems(0).Remove()
            ListViewSelectedPayitems.Items.Insert(0, lvi1)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Example: a row at index 3 gives i = 2; after the original is removed, inserting at 2 puts it
    ''' one place higher. A row at index 0 gives -1 and returns unchanged.
    ''' </summary>
    Private Sub MoveUpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemMoveUp.Click
        Try
            Dim i As Integer = ListViewSelectedPayitems.SelectedItems(0).Index - 1

            If i < 0 Then Exit Sub

            Dim lvi1 As ListViewItem = ListViewSelectedPayitems.SelectedItems(0).Clone
            ListViewSelectedPayitems.SelectedItems(0).Remove()
            ListViewSelectedPayitems.Items.Insert(i, lvi1)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Example: in [A,B,C,D] with B at 1, i = 2. Removing B gives [A,C,D], and inserting at 2 gives
    ''' [A,C,B,D]. The last row gives i equal to Count and returns unchanged.
    ''' </summary>
    Private Sub MoveDownToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemMoveDown.Click
        Try
            Dim i As Integer = ListViewSelectedPayitems.SelectedItems(0).Index + 1

            If i > ListViewSelectedPayitems.Items.Count - 1 Then Exit Sub

            Dim lvi1 As ListViewItem = ListViewSelectedPayitems.SelectedItems(0).Clone
            ListViewSelectedPayitems.SelectedItems(0).Remove()
            ListViewSelectedPayitems.Items.Insert(i, lvi1)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the warning flag, then queues a command on the AutoCAD command line; the trailing
    ''' space submits it like Enter.
    ''' </summary>
    Private Sub AppendsPayItemsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAppendsPayItems.Click
        ShowSelectedPayitemsWarningFlag = False
        SendStringToExecute("PELTELIN_EMX_AppendsPayitems ", True, False, False)
    End Sub

    ''' <summary>
    ''' Same as the append handler, but queues the replace command.
    ''' </summary>
    Private Sub ReplacePayItemsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemReplacePayItems.Click
        ShowSelectedPayitemsWarningFlag = False
        SendStringToExecute("PELTELIN_EMX_ReplacesPayitems ", True, False, False)
    End Sub

    ''' <summary>
    ''' Resets SelectedPayitem, and when the box is checked takes the first checked row of frmMain's
    ''' list. In both cases it clears LastListView and the selections in both pay item lists.
    ''' Checking requires at least one checked row, which the remove and clear handlers keep by
    ''' disabling the box.
    ''' </summary>
    Private Sub CheckBoxDrawWithCheckedPayItems_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxDrawWithCheckedPayItems.CheckedChanged
        SelectedPayitem = Nothing

        If CheckBoxDrawWithCheckedPayItems.Checked = True Then
            SelectedPayitem = frmMain.ListViewSelectedPayitems.CheckedItems(0)
        End If
        LastListView = Nothing
        ListViewPayitems.SelectedItems.Clear()
        ListViewFilteredPayitems.SelectedItems.Clear()
    End Sub

    ''' <summary>
    ''' Has no Handles clause. For each checked row with a tag, it selects the ListViewItemOriginal
    ''' of that row's EntityAttributes, after clearing ListViewPayitems' selection.
    ''' </summary>
    Private Sub SelectCheckedPayItemsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Try
            ListViewPayitems.SelectedItems.Clear()
            Dim ea As EntityAttributes = Nothing
            ' Tag is assigned to EntityAttributes by implicit conversion, so a tag of another type
            ' throws and is logged.
            For Each lvi As ListViewItem In ListViewSelectedPayitems.CheckedItems
                If lvi.Tag IsNot Nothing Then
                    ea = lvi.Tag
                    ea.ListViewItemOriginal.Selected = True
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Holds focus while the menu is open. It sets each item's state: append and replace need a
    ''' checked row, remove needs a selection, and the move items need exactly one selected row
    ''' among two or more. Labels switch to the plural for more than one checked or selected row.
    ''' </summary>
    Private Sub ContextMenuStripSelectedPayItems_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripSelectedPayItems.Opening
        UndockedKeepFocus(True)
        If ListViewSelectedPayitems.Items.Count < 1 Then
            e.Cancel = True
            ' The menu will not open, so the focus hold taken above is released here.
            UndockedKeepFocus(False)
        Else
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

            If ListViewSelectedPayitems.Items.Count > 1 AndAlso ListViewSelectedPayitems.SelectedItems.Count = 1 Then
                ToolStripMenuItemMoveTop.Enabled = True
                ToolStripMenuItemMoveUp.Enabled = True
                ToolStripMenuItemMoveDown.Enabled = True
            Else
                ToolStripMenuItemMoveTop.Enabled = False
                ToolStripMenuItemMoveUp.Enabled = False
                ToolStripMenuItemMoveDown.Enabled = False
            End If
        End If
    End Sub

    Private Sub ContextMenuStripSelectedPayItems_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles ContextMenuStripSelectedPayItems.Closing
        UndockedKeepFocus(False)
    End Sub

    ''' <summary>
    ''' Cancels the properties menu when ListViewProperties is empty, releasing the focus hold as
    ''' above.
    ''' </summary>
    Private Sub ContextMenuStripEntityPayItems_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripEntityPayItems.Opening
        UndockedKeepFocus(True)
        If ListViewProperties.Items.Count < 1 Then
            e.Cancel = True
            UndockedKeepFocus(False)
        End If
    End Sub

    Private Sub ContextMenuStripEntityPayItems_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles ContextMenuStripEntityPayItems.Closing
        UndockedKeepFocus(False)
    End Sub

    ''' <summary>
    ''' Passing Nothing empties the list. Otherwise each selected row of _lv is copied once, keyed
    ''' by its text joined to its second column; for example "A" and "B" give key "AB". A row whose
    ''' key already exists is skipped and flagged.
    ''' </summary>
    Public Sub RefreshPayitems(_lv As ListView)
        Try


            If _lv Is Nothing Then
                ListViewSelectedPayitems.Items.Clear()
                Exit Sub
            End If
            Dim lviNew As ListViewItem = Nothing
            Dim AlreadyExists As Boolean = False
            For Each Payitem As ListViewItem In _lv.SelectedItems
                ' Rows with ImageIndex 0 or 1 are skipped silently and do not set AlreadyExists.
                If Payitem.ImageIndex > 1 Then
                    If Not ListViewSelectedPayitems.Items.ContainsKey(Payitem.Text & Payitem.SubItems(1).Text) Then
                        lviNew = New ListViewItem(Payitem.Text)
                        lviNew.Name = Payitem.Text & Payitem.SubItems(1).Text

                        lviNew.SubItems.Add(Payitem.SubItems(1).Text)
                        ' Must be False, or the separate background colour of the second column is
                        ' ignored.
                        lviNew.UseItemStyleForSubItems = False
                        lviNew.BackColor = BackColorNormal
                        lviNew.SubItems(1).BackColor = BackColorData
                        ' Rows from lvPayitems keep their own tag; rows from any other list take
                        ' the tag of their EntityAttributes' TextFilterListViewItem.
                        If Payitem.ListView.Name = lvPayitems.Name Then
                            lviNew.Tag = Payitem.Tag
                        Else
                            lviNew.Tag = DirectCast(Payitem.Tag, EntityAttributes).TextFilterListViewItem.Tag
                        End If
                        ListViewSelectedPayitems.Items.Add(lviNew)
                    Else
                        AlreadyExists = True
                    End If
                End If
            Next
            ' One duplicate is enough to report "already selected", even when other rows were
            ' added.
            If AlreadyExists = True Then
                ed_WriteMessage("Some pay item(s) already selected.")
            Else
                ed_WriteMessage("Selected pay item(s) added to list.")
            End If
            ListViewSelectedPayitems.SelectedItems.Clear()
            TabControl1.SelectedTab = TabPageSelected
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Index 0 is the "All pay item data" entry. It shows every kept application without reloading
    ''' the combo, while any other entry reads only that application's XData. Only AutoCAD
    ''' exceptions are caught here.
    ''' </summary>
    Private Sub ComboBoxRegAppNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxRegAppNames.SelectedIndexChanged
        Try
            If ComboBoxRegAppNames.SelectedIndex = 0 Then
                RefreshProperties(Nothing, False)
            Else
                RefreshProperties(ComboBoxRegAppNames.SelectedItem.ToString)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Locks the document and opens the current entity read-only in an open-close transaction. It
    ''' reads that application's XData and hands it on with LoadRegAppNames False, so the combo
    ''' keeps its entries. If the entity has no XData for the name, rb stays Nothing and the main
    ''' overload shows all of the object's XData instead.
    ''' </summary>
    Public Sub RefreshProperties(RegAppName As String)
        Using doc.LockDocument
            Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim rb As ResultBuffer = Nothing
                    If Not CurrentObjectID.IsNull Then
                        Dim MyEntity As Entity = tr.GetObject(CurrentObjectID, OpenMode.ForRead, False)
                        rb = MyEntity.GetXDataForApplication(RegAppName)
                    End If
                    RefreshProperties(rb, False)
                Finally
                    ' The entity is only read, so committing just ends the transaction.
                    tr.Commit()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds ListViewProperties from XData pairs and returns PayItems, refilled with PELTELIN
    ''' pay item values. An application name row sets the category for the rows after it until the
    ''' next name row.
    ''' </summary>
    Public Function RefreshProperties(Optional _rb As ResultBuffer = Nothing, Optional LoadRegAppNames As Boolean = True) As Collection
        ' Guards against re-entry: setting the combo's SelectedIndex in FilterXDataAppsItems
        ' raises SelectedIndexChanged, which calls back into this function. A nested call returns
        ' at once, without touching the lists or the guard.
        Static InProcess As Boolean = False

        Dim Category As Group = Group.QTO
        Dim SpAllNotFiltered As New StringPairs
        Dim spAll As New StringPairs
        Dim lvisQTOParms As New List(Of ListViewItem)
        Dim lvisAdHocs As New List(Of ListViewItem)
        Try
            ' A nested call returns the PayItems left by the outer call without clearing it.
            If InProcess = True Then Return PayItems
            InProcess = True

            PayItems.Clear()

            ListViewProperties.Items.Clear()
            If _rb Is Nothing Then 'If no rb then get current rb.
                If CurrentObjectID.IsNull Then
                    ' With no object, an empty set is filtered with reload on. This leaves the
                    ' combo holding only "All pay item data" and the property list empty.
                    SpAllNotFiltered = FilterXDataAppsItems(New StringPairs, True)
                    GoTo LetsQuit
                Else
                    spAll = XDataToStringPairs(GetXDataFromObject(CurrentObjectID))
                End If
            Else
                spAll = XDataToStringPairs(_rb)
            End If

            ' Stores the object id in the list's Tag alongside the rows shown.
            If CurrentObjectID <> Nothing Then ListViewProperties.Tag = CurrentObjectID

            'Filter XDataStringPair to get the QTO records.
            SpAllNotFiltered = FilterXDataAppsItems(spAll, LoadRegAppNames)

            Dim MakeBold As Boolean = False
            For Each pair As myStringPair In SpAllNotFiltered
                ' Name rows set the category and make this one row bold; other rows keep the
                ' category already in force.
                Select Case pair.String2
                    Case "ZalroRa"
                        Category = Group.PELTELIN
                        MakeBold = True
                    Case "AeccUiQTOPayItemFormulaParameters"
                        Category = Group.QTOParms
                        MakeBold = True
                    Case "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaExpression"
                        Category = Group.QTO
                        MakeBold = True
                End Select

                ' An "adhoc" match overrides the category for this row only; see the reset after
                ' the styling.
                If InStr(pair.String2, "adhoc", CompareMethod.Text) Then
                    Category = Group.Adhocs
                End If

                Dim lvsubItem1 As String = getValueByIndex(pair.String2, 0, "=")
                Dim lvsubItem2 As String = getValueByIndex(pair.String2, 1, "=")

                ' When both parts come back equal and non-empty, the first column shows String1
                ' instead; for name rows that is "1001".
                If lvsubItem1 = lvsubItem2 And lvsubItem2 <> "" Then
                    lvsubItem1 = pair.String1
                End If

                Dim lvi1 As ListViewItem = ListViewProperties.Items.Add(lvsubItem1)
                lvi1.BackColor = BackColorNormal
                lvi1.ForeColor = ForeColorNormal

                If InStr(pair.String2, "PayItem=", CompareMethod.Text) Then
                    lvisAdHocs.Add(lvi1)
                End If

                ' Only name rows are bold, since MakeBold is reset after each one below.
                If MakeBold Then
                    lvi1.Font = New Font(lvi1.Font, FontStyle.Bold)
                Else
                    lvi1.Font = New Font(lvi1.Font, FontStyle.Regular)
                End If

                ' Must be False so the value column can take its own colours and fonts.
                lvi1.UseItemStyleForSubItems = False

                Dim lvi2 As ListViewItem.ListViewSubItem = lvi1.SubItems.Add(lvsubItem2)
                lvi2.BackColor = BackColorData
                lvi2.ForeColor = ForeColorNormal

                ' Example: a PELTELIN row "PayItem=X" shows X blue and underlined and adds X to
                ' PayItems. QTOParms and Adhocs rows go to their lists, QTO rows keep default
                ' styling, and any other category turns dark red.
                Select Case Category
                    Case Group.Adhocs
                        lvisAdHocs.Add(lvi1)
                    Case Group.PELTELIN
                        ' Only PELTELIN rows holding "PayItem=" with a non-blank value are
                        ' returned in PayItems.
                        If InStr(pair.String2, "PayItem=", CompareMethod.Text) Then
                            lvi1.Font = New Font(lvi1.Font, FontStyle.Italic)
                            lvi2.ForeColor = Color.Blue
                            lvi2.Font = New Font(lvi2.Font, FontStyle.Underline)
                            lvi2.BackColor = BackColorNormal
                            If Trim(lvsubItem2) <> "" Then
                                PayItems.Add(lvsubItem2)
                            End If
                        End If
                    Case Group.QTOParms
                        lvisQTOParms.Add(lvi1)
                    Case Group.QTO
                    Case Else
                        lvi1.ForeColor = Color.DarkRed
                End Select

                ' After an adhoc row, the following rows are treated as PELTELIN rather than the
                ' earlier category.
                If Category = Group.Adhocs Then Category = Group.PELTELIN

                ' The name row's value column gets the normal background and italics, and the flag
                ' is cleared for the next row.
                If MakeBold Then
                    MakeBold = False
                    lvi2.BackColor = BackColorNormal
                    lvi2.Font = New Font(lvi2.Font, FontStyle.Italic)
                End If
            Next

            ' Writes each pay item to the command line on its own line; for "A" and "B" the
            ' message is LF A LF B LF. It then switches to the XData tab.
            If ListViewProperties.Items.Count > 0 Then
                Dim strMsg As String = vbLf

                For Each strpayitem As Object In PayItems
                    strMsg = strMsg & strpayitem.ToString & vbLf
                Next
                ed.WriteMessage(strMsg)
                TabControl1.SelectedTab = TabPageXData
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
' Reached by every path but the nested return, so the outer call always releases the guard.
LetsQuit:
        InProcess = False
        Return PayItems
    End Function

    ''' <summary>
    ''' Keeps the pairs of the four known applications and drops all others. A code 1001 pair, the
    ''' XData application name, turns inclusion on or off for itself and every pair after it until
    ''' the next 1001. Pairs before the first 1001 are dropped because Include starts False.
    ''' </summary>
    Public Function FilterXDataAppsItems(sPairs As StringPairs, LoadRegAppNames As Boolean) As StringPairs
        Dim StrPairsTemp As New StringPairs
        Dim Include As Boolean = False
        ' Items.Clear sets SelectedIndex to -1, so setting index 0 at the end always raises
        ' SelectedIndexChanged.
        If LoadRegAppNames Then
            ComboBoxRegAppNames.Items.Clear()
            ComboBoxRegAppNames.Items.Add("All pay item data")
        End If


        ' With Nothing input the combo has been cleared but gets no selection.
        If sPairs Is Nothing = True Then Return New StringPairs
        For Each xdataStr As myStringPair In sPairs

            If xdataStr.String1 = "1001" Then
                Select Case xdataStr.String2
                    Case "ZalroRa"
                        Include = True
                        If LoadRegAppNames Then ComboBoxRegAppNames.Items.Add(xdataStr.String2)
                    Case "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOPayItemFormulaExpression"
                        Include = True
                        If LoadRegAppNames Then ComboBoxRegAppNames.Items.Add(xdataStr.String2)
                    Case "AeccUiQTOEntityPayItemData"
                        Include = True
                        If LoadRegAppNames Then ComboBoxRegAppNames.Items.Add(xdataStr.String2)
                    Case Else
                        Include = False
                        ' Skips the unknown name row itself; Include stays False, so its following
                        ' pairs are dropped too.
                        Continue For
                End Select
            End If

            If Include Then
                StrPairsTemp.Add(xdataStr)
            End If
        Next
        ' Triggers SelectedIndexChanged, which calls RefreshProperties(Nothing, False); inside a
        ' running RefreshProperties that nested call returns at once.
        If LoadRegAppNames Then ComboBoxRegAppNames.SelectedIndex = 0

        Return StrPairsTemp
    End Function

End Class
End Namespace
