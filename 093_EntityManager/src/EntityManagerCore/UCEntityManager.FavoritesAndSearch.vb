' Backs the entity manager's favorites menu, its two pay-item filters, its search box and its draw
' buttons. Tree nodes and list rows are turned into Favorite entries, and these are kept in two
' places at once: the favorites drop-down and slFavorites. Both filters copy matching rows of
' ListViewPayitems into ListViewFilteredPayitems and then swap which of the two lists is visible.
' Text boxes set ps.KeepFocus while they are being edited, and they clear it on Enter, on losing
' focus or on Clear. Draw buttons queue a command, and a shared handler then forwards it to
' SendDrawCommand. Option Compare Text makes every =, <> and InStr comparison here
' case-insensitive.
Option Compare Text
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Geometry
Imports PELTELIN.CADD.Standards
Imports PELTELIN.CADD.Standards.General
Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl


#Region "Add/Remove Favorites"
    ''' <summary>
    ''' Builds a Favorite from the tree node, or from the node plus a list row, and registers it.
    ''' Returns True only when a new entry was added. Returns False when the key is already present,
    ''' when the path test fails, or when an exception was logged.
    ''' </summary>
    Private Function AddToFavorites(tn As TreeNode, lvi As ListViewItem) As Boolean

        Try
            Dim FavoriteItem As ToolStripItem
            Dim FavoritePayitem As New Favorite

            If lvi IsNot Nothing Then
                If lvi.Tag IsNot Nothing Then
                    ' A row whose Tag is a TreeNode is dropped, so the favorite describes the tree
                    ' node alone.
                    If lvi.Tag.GetType Is GetType(TreeNode) Then lvi = Nothing
                End If
            End If

            Dim nm As String = tn.Text
            ' The path is the node's FullPath, with the row text appended when a row is used. For
            ' example, node path "Roads\Curbs" and row "C1" give "Roads\Curbs\C1".
            FavoritePayitem.Path = tn.FullPath

            If lvi IsNot Nothing Then
                nm = lvi.Text
                FavoritePayitem.Path &= "\" & lvi.Text
                FavoritePayitem.Image = lvi.ImageIndex
                ' Assumes the row has at least four sub-items; columns 1 to 3 supply the
                ' description, layer and block.
                FavoritePayitem.Description = lvi.SubItems(1).Text
                FavoritePayitem.Layer = lvi.SubItems(2).Text
                FavoritePayitem.Block = lvi.SubItems(3).Text
            End If

            ' CurrentPath is assigned before the duplicate check, so it changes even when nothing
            ' is added.
            CurrentPath = FavoritePayitem

            If FavoritePayitem.Path.Trim IsNot "" Then
                ' The menu item and the slFavorites entry are added together under the same Key,
                ' which keeps the menu and the list in step. The menu text is the name, a space,
                ' then the description.
                If Not slFavorites.Contains(FavoritePayitem.Key) Then
                    FavoriteItem = FavoritesToolStripDropDownButton.DropDownItems.Add(nm & " " & FavoritePayitem.Description)
                    FavoriteItem.Image = ImageListEntity.Images(FavoritePayitem.Image)
                    FavoriteItem.Tag = FavoritePayitem
                    slFavorites.Add(FavoritePayitem.Key, FavoritePayitem)
                    Return True
                End If
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        ' Reached for a duplicate key, for a path that fails the test above, or after a logged
        ' exception.
        Return False
    End Function

    ''' <summary>
    ''' The clicked entry's Tag is the favorites-menu item that DropDownOpening linked to it, and
    ''' that item's Tag holds the Favorite. Both the menu entry and its key are removed.
    ''' </summary>
    Private Sub RemoveFromFavoritesToolStripMenuItem_DropDownItemClicked(sender As Object,
            e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles _
            RemoveFromFavoritesToolStripMenuItem.DropDownItemClicked
        Dim mi As ToolStripMenuItem = e.ClickedItem.Tag
        Dim FavoritePayitem As Favorite = mi.Tag
        FavoritesToolStripDropDownButton.DropDownItems.Remove(mi)
        If slFavorites.Contains(FavoritePayitem.Key) Then slFavorites.Remove(FavoritePayitem.Key)
    End Sub

    ''' <summary>
    ''' Rebuilds the Remove submenu each time it opens, so it always mirrors the current favorites
    ''' menu. The first entry is a disabled, checked header, followed by a separator, then one entry
    ''' per tagged favorite with its text and image copied.
    ''' </summary>
    Private Sub RemoveFromFavoritesToolStripMenuItem_DropDownOpening(sender As Object, e As EventArgs) Handles _
        RemoveFromFavoritesToolStripMenuItem.DropDownOpening
        Dim FavoriteItem As ToolStripItem = Nothing
        Dim mi As ToolStripMenuItem
        RemoveFromFavoritesToolStripMenuItem.DropDownItems.Clear()
        mi = RemoveFromFavoritesToolStripMenuItem.DropDownItems.Add("Select Item to Remove")
        mi.Enabled = False
        mi.Checked = True
        RemoveFromFavoritesToolStripMenuItem.DropDownItems.Add("-")
        For Each tsi As Object In FavoritesToolStripDropDownButton.DropDownItems
            FavoriteItem = tsi
            ' Favorites-menu entries with no Tag are left out of the list.
            If FavoriteItem IsNot Nothing Then
                If FavoriteItem.Tag IsNot Nothing Then
                    mi = RemoveFromFavoritesToolStripMenuItem.DropDownItems.Add(FavoriteItem.Text)
                    mi.Image = FavoriteItem.Image
                    mi.Tag = FavoriteItem
                End If
            End If
        Next
    End Sub

    Private Sub OrganizeFavoritesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _
        OrganizeFavoritesToolStripMenuItem.Click
        ' The dialog is shown modally through AutoCAD with frmMain as its owner, and the Using
        ' block disposes it after it closes.
        Using frm As New formFavorites
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, frm)
        End Using
    End Sub

#End Region

#Region "Filter Payitems"

    Private Sub ToolStripTextBoxFilter_GotFocus(sender As Object, e As EventArgs) Handles ToolStripTextBoxFilter.GotFocus
        ' Set while typing and cleared on Enter, on losing focus and on Clear.
        ps.KeepFocus = True
    End Sub

    Private Sub ToolStripTextBoxFilter_KeyUp(sender As Object, e As KeyEventArgs) Handles ToolStripTextBoxFilter.KeyUp
        ' Key value 13 is Enter; only Enter runs the filter.
        If e.KeyValue = 13 Then
            PayitemFilterSearch()
            ' Moving selection to the filter button takes focus out of the box, which lets its
            ' LostFocus handler run.
            ToolStripButtonPayitemFilter.Select()
            ps.KeepFocus = False
        End If
    End Sub

    ''' <summary>
    ''' When ps is floating (Dock None), the first loss of focus is refused by refocusing the box.
    ''' The static flag alternates between calls, so the next loss goes through and finishes the
    ''' handler.
    ''' </summary>
    Private Sub ToolStripTextBoxFilter_LostFocus(sender As Object, e As EventArgs) Handles ToolStripTextBoxFilter.LostFocus
        Static settingFocus As Boolean = True
        If ps.Dock.Equals(DockSides.None) Then
            If settingFocus Then
                settingFocus = False
                ToolStripTextBoxFilter.Focus()
                Exit Sub
            Else : settingFocus = True
            End If
        End If

        ' An empty or blank box gets the prompt back, and the unfiltered list is shown again.
        If Trim(ToolStripTextBoxFilter.Text) = "" Then
            ShowFilterPrompt()
        End If
        ps.KeepFocus = False
    End Sub

    ''' <summary>
    ''' Puts the filter prompt back and shows the unfiltered list.
    ''' </summary>
    Private Sub ShowFilterPrompt()
        ToolStripTextBoxFilter.BackColor = FilterTextBackcolor
        ToolStripTextBoxFilter.Text = FilterTextPrompt
        ListViewFilteredPayitems.Visible = False
        ListViewPayitems.Visible = True
    End Sub

    Private Sub ToolStripTextBoxFilter_MouseDown(sender As Object, e As MouseEventArgs) Handles ToolStripTextBoxFilter.MouseDown
        ' The prompt is recognized by its back color. The first click clears it and switches to
        ' white so typing starts from an empty box.
        If ToolStripTextBoxFilter.BackColor = FilterTextBackcolor Then
            ToolStripTextBoxFilter.BackColor = Color.White
            ToolStripTextBoxFilter.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only returns early; typing does not filter. Filtering waits for Enter or the button.
    ''' </summary>
    Private Sub ToolStripTextBoxFilter_TextChanged(sender As Object, e As EventArgs) Handles ToolStripTextBoxFilter.TextChanged
        If ToolStripTextBoxFilter.Text = FilterTextPrompt Then Exit Sub
        If ToolStripTextBoxFilter.Text = "" Then Exit Sub
    End Sub

    Private Sub ClearToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearToolStripMenuItem.Click
        ' Emptying the text first means a later Reapply is the only way back to the last search.
        ToolStripTextBoxFilter.Text = ""
        ' Restores the prompt and the full list.
        ShowFilterPrompt()
        ps.KeepFocus = False
    End Sub

    Private Sub ReapplyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReapplyToolStripMenuItem.Click
        ' SaveLast holds the last text actually searched; if it is empty, PayitemFilterSearch
        ' returns without doing anything.
        ToolStripTextBoxFilter.Text = SaveLast
        ToolStripButtonPayitemFilter_ButtonClick(sender, e)
    End Sub

    Private Sub ToolStripButtonPayitemFilter_ButtonClick(sender As Object, e As EventArgs) Handles _
        ToolStripButtonPayitemFilter.ButtonClick
        PayitemFilterSearch()
    End Sub

    ''' <summary>
    ''' Case-insensitive substring filter over columns 0 to 3 of the full list. Matching rows are
    ''' cloned into the filtered list, with duplicates dropped by key. Returns at once for empty
    ''' text or for the prompt text.
    ''' </summary>
    Private Sub PayitemFilterSearch()
        If ToolStripTextBoxFilter.Text = "" OrElse ToolStripTextBoxFilter.Text = FilterTextPrompt Then Exit Sub
        If ToolStripTextBoxFilter.Text <> FilterTextPrompt Then SaveLast = ToolStripTextBoxFilter.Text
        Dim tn As TreeNode
        Dim lvi As ListViewItem
        Dim showed500 As Boolean

        Try
            showed500 = False
            Dim SearchText As String = ToolStripTextBoxFilter.Text
            Dim s As String = ""
            Dim t As String = ""

            ListViewFilteredPayitems.Items.Clear()

            For Each lvis As ListViewItem In ListViewPayitems.Items
                ' Rows with image index 0 or 1 are never matched.
                If lvis.ImageIndex > 1 Then
                    ' Columns are joined without a separator, so a match can span two columns. For
                    ' example, "AB" followed by "CD" gives "ABCD", which matches the search "BC".
                    s = lvis.Text & lvis.SubItems(1).Text & lvis.SubItems(2).Text & lvis.SubItems(3).Text
                    If InStr(s, SearchText, CompareMethod.Text) <> 0 Then
                        t = lvis.Text & lvis.SubItems(1).Text
                        ' The key is the row text plus the description. For example, "101" and
                        ' "Curb" give "101Curb", so a second row with the same pair is skipped.
                        If Not ListViewFilteredPayitems.Items.ContainsKey(t) Then

                            lvi = lvis.Clone
                            lvi.Name = t
                            ' Links the copy back to its row in the full list.
                            CType(lvi.Tag, EntityAttributes).TextFilterListViewItem = lvis
                            ListViewFilteredPayitems.Items.Add(lvi)

                            ' Asked once, when the 501st copy is added. Cancel stops the loop and
                            ' keeps the items already found.
                            If ListViewFilteredPayitems.Items.Count > 500 AndAlso Not showed500 Then
                                showed500 = True
                                If MsgBox("More than 500 items found, continue searching?", MsgBoxStyle.OkCancel,
                                          "Filter by Search Text") <> MsgBoxResult.Ok Then Exit For
                            End If
                        End If
                    End If
                End If
            Next
            ' The first match's original tree node is revealed and selected, and the count is
            ' written to the command line.
            If ListViewFilteredPayitems.Items.Count > 0 Then
                tn = CType(ListViewFilteredPayitems.Items(0).Tag, EntityAttributes).NodeOriginal
                tn.EnsureVisible()
                tvPayitems.SelectedNode = tn
                ed_WriteMessage(ListViewFilteredPayitems.Items.Count.ToString & " pay items found.")
            Else : ed_WriteMessage("No pay items found.")
            End If
            ' The filtered list replaces the full one even when it is empty.
            ListViewFilteredPayitems.Visible = True
            ListViewPayitems.Visible = False

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Filter from ListView Payitems"

    ''' <summary>
    ''' Exact-match filter: keeps every row whose value in the given column equals the selected pay
    ''' item's value there. Because of Option Compare Text, the comparison ignores case. Stops early
    ''' with a message when the column is missing, the value is blank, or isPayItem rejects the
    ''' list.
    ''' </summary>
    Private Sub ListViewItemMatches(column As Integer, lv As ListView)
        Static inPayitemMatches As Boolean = False

        ' SelectedPayitem is not checked for Nothing here; both column-click callers check it
        ' first.
        If SelectedPayitem.SubItems.Count <= column Then Exit Sub
        If SelectedPayitem.SubItems(column).Text.Trim = "" Then _
            ed_WriteMessage("Selected pay item data for """ & lv.Columns(column).Text & """ is empty.") : Exit Sub
        If Not isPayItem(lv) Then ed_WriteMessage("Must select valid pay item data for search.") : Exit Sub
        Dim tn As TreeNode
        Dim lvi As ListViewItem
        Dim SearchText As String
        Dim showed500 As Boolean

        ' The static guard blocks re-entry while a search is running, and it is reset in Finally
        ' even after an exception.
        If inPayitemMatches Then Exit Sub
        inPayitemMatches = True
        lvi = Nothing
        SearchText = SelectedPayitem.SubItems(column).Text
        showed500 = False
        Me.Cursor = Cursors.WaitCursor

        ed_WriteMessage("Searching for column data """ & lv.Columns(column).Text & """ = """ & SearchText & """.")

        Try
            ListViewFilteredPayitems.Items.Clear()

            For Each lvis As ListViewItem In ListViewPayitems.Items
                If lvis.ImageIndex > 1 Then
                    If SearchText = lvis.SubItems(column).Text Then
                        If Not ListViewFilteredPayitems.Items.ContainsKey(lvis.Text & lvis.SubItems(1).Text) Then

                            lvi = lvis.Clone
                            ' Copies are shown in dark green, which sets them apart from
                            ' text-filter results.
                            For Each lvsi As ListViewItem.ListViewSubItem In lvi.SubItems
                                lvsi.ForeColor = Color.DarkGreen
                            Next
                            lvi.Name = lvis.Text & lvis.SubItems(1).Text
                            CType(lvi.Tag, EntityAttributes).TextFilterListViewItem = lvis
                            ListViewFilteredPayitems.Items.Add(lvi)

                            If ListViewFilteredPayitems.Items.Count > 500 AndAlso Not showed500 Then
                                showed500 = True
                                If MsgBox("More than 500 items found, continue searching?", MsgBoxStyle.OkCancel,
                                          "Filter by Column Text") <> MsgBoxResult.Ok Then Exit For
                            End If
                        End If
                    End If
                End If
            Next
            If ListViewFilteredPayitems.Items.Count > 0 Then
                ' Reselects the previous item in the new list by its key of text plus column 1. If
                ' that key is absent, the indexer returns Nothing and the first row is used
                ' instead.
                If SelectedPayitem IsNot Nothing Then _
                    SelectedPayitem = ListViewFilteredPayitems.Items(SelectedPayitem.SubItems(0).Text & SelectedPayitem.SubItems(1).Text)
                If SelectedPayitem Is Nothing Then _
                    SelectedPayitem = ListViewFilteredPayitems.Items(0)

                SelectedPayitem.EnsureVisible()
                ' Scrolls so the selected item is the first visible row.
                ListViewFilteredPayitems.TopItem = SelectedPayitem
                SelectedPayitem.Selected = True
                tn = CType(SelectedPayitem.Tag, EntityAttributes).NodeOriginal
                tn.EnsureVisible()
                tvPayitems.SelectedNode = tn
                ed_WriteMessage(ListViewFilteredPayitems.Items.Count.ToString & " pay items found.")
                ListViewFilteredPayitems.Visible = True
                ListViewPayitems.Visible = False
                ListViewFilteredPayitems.Focus()
            Else : ed_WriteMessage("No pay items found for """ & lv.Columns(column).Text & """ = """ & SearchText &
                               """.")
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Finally
            ' Runs on every exit from the Try, so the cursor and the guard are always restored.
            Me.Cursor = Cursors.Default
            inPayitemMatches = False
        End Try
    End Sub

    Private Sub ListViewPayitems_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles _
        ListViewPayitems.ColumnClick
        If SelectedPayitem Is Nothing Then Exit Sub
        ' Columns 0 and 1 are not matched on; only the later columns start a column filter.
        If e.Column = 0 Or e.Column = 1 Then Exit Sub
        ListViewItemMatches(e.Column, ListViewPayitems)
    End Sub

    Private Sub ListViewFilteredPayitems_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles _
        ListViewFilteredPayitems.ColumnClick
        If SelectedPayitem Is Nothing Then Exit Sub
        ' In the filtered list, clicking column 0 or 1 clears the filter and returns to the full
        ' list.
        If e.Column = 0 Or e.Column = 1 Then
            ClearToolStripMenuItem_Click(sender, New System.EventArgs())
            Exit Sub
        End If
        ListViewItemMatches(e.Column, ListViewFilteredPayitems)
    End Sub

#End Region

#Region "Search"

    Private Sub ToolStripButtonSearch_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSearch.Click
        ' The button passes True; typing and Enter call SearchItemsTextNext instead.
        SearchItemsTextNextOccurence(True)
    End Sub

    Private Sub ToolStripTextBoxSearch_GotFocus(sender As Object, e As EventArgs) Handles ToolStripTextBoxSearch.GotFocus
        ps.KeepFocus = True
    End Sub

    Private Sub SearchToolStripTextBox_TextChanged(sender As Object, e As EventArgs) Handles ToolStripTextBoxSearch.TextChanged
        ' Searches incrementally on each change. Skipped before frmMain exists, for the prompt
        ' text, and for an empty box.
        If frmMain Is Nothing Then Exit Sub
        If ToolStripTextBoxSearch.Text = SearchTextPrompt Then Exit Sub
        If ToolStripTextBoxSearch.Text = "" Then Exit Sub
        SearchItemsTextNext()
    End Sub

    Private Sub SearchToolStripTextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles ToolStripTextBoxSearch.KeyUp
        If e.KeyValue = 13 Then
            SearchItemsTextNext()
            ToolStripButtonSearch.Select()
            ps.KeepFocus = False
        End If
    End Sub

    ''' <summary>
    ''' Uses the same alternating refocus as the filter box while ps is floating, then restores the
    ''' prompt and its back color when the box is blank.
    ''' </summary>
    Private Sub SearchToolStripTextBox_LostFocus(sender As Object, e As EventArgs) Handles ToolStripTextBoxSearch.LostFocus
        Static settingFocus As Boolean = True
        If ps.Dock.Equals(DockSides.None) Then
            If settingFocus Then
                settingFocus = False
                ToolStripTextBoxSearch.Focus()
                Exit Sub
            Else : settingFocus = True
            End If
        End If

        If Trim(ToolStripTextBoxSearch.Text) = "" Then
            ToolStripTextBoxSearch.BackColor = SearchTextBackcolor
            ToolStripTextBoxSearch.Text = SearchTextPrompt
        End If
        ps.KeepFocus = False
    End Sub

    Private Sub SearchToolStripTextBox_MouseDown(sender As Object, e As MouseEventArgs) Handles ToolStripTextBoxSearch.MouseDown
        ' The first click on the prompt clears it, as in the filter box.
        If ToolStripTextBoxSearch.BackColor = SearchTextBackcolor Then
            ToolStripTextBoxSearch.BackColor = Color.White
            ToolStripTextBoxSearch.Text = ""
        End If
    End Sub

#End Region

#Region "Draw"

    Private Sub ToolStripDraw_MouseEnter(sender As Object, e As EventArgs) Handles ToolStripDraw.MouseEnter
        ' While floating, the draw strip takes focus as soon as the mouse enters it.
        If ps.Dock.Equals(DockSides.None) Then ToolStripDraw.Focus()
    End Sub

    ''' <summary>
    ''' Shared handler for every draw button. It needs a selected pay item whose Tag is
    ''' EntityAttributes, picks the command by comparing the sender's Name, queues it, and then
    ''' returns focus to the drawing.
    ''' </summary>
    Private Sub ToolStripButtonDraw_Click(sender As Object, e As EventArgs) Handles _
        ToolStripButtonDrawLine.Click, ToolStripButtonDrawPolyline.Click,
        ToolStripButtonDrawPolygon.Click, ToolStripButtonDrawRectangle.Click,
        ToolStripButtonDrawArc.Click, ToolStripButtonDrawCircle.Click, ToolStripButtonDrawSpline.Click,
        ToolStripButtonDrawEllipse.Click, ToolStripButtonDrawEllipseArc.Click, ToolStripButtonInsertBlock.Click,
        ToolStripButtonOffset.Click, ToolStripButtonMLine.Click

        If SelectedPayitem Is Nothing OrElse TypeOf SelectedPayitem.Tag IsNot EntityAttributes Then
            Beep()
            ed_WriteMessage("No pay items selected.")
            Exit Sub
        End If

        ps.KeepFocus = False
        ' Set before the command is queued, so it is already in place when the queued command
        ' runs.
        ShowSelectedPayitemsWarningFlag = True

        Select Case CType(sender, ToolStripButton).Name
            Case ToolStripButtonDrawLine.Name
                ' The trailing space ends the command string.
                SendStringToExecute("PELTELIN_EMX_Draw_line ", True, False, False)
            Case ToolStripButtonDrawPolyline.Name
                SendStringToExecute("PELTELIN_EMX_Draw_pline ", True, False, False)
            Case ToolStripButtonDrawPolygon.Name
                SendStringToExecute("PELTELIN_EMX_Draw_polygon ", True, False, False)
            Case ToolStripButtonDrawCircle.Name
                SendStringToExecute("PELTELIN_EMX_Draw_circle ", True, False, False)
            Case ToolStripButtonDrawSpline.Name
                SendStringToExecute("PELTELIN_EMX_Draw_spline ", True, False, False)
            Case ToolStripButtonDrawRectangle.Name
                SendStringToExecute("PELTELIN_EMX_Draw_rectangle ", True, False, False)
            Case ToolStripButtonDrawArc.Name
                SendStringToExecute("PELTELIN_EMX_Draw_arc ", True, False, False)
            Case ToolStripButtonDrawEllipse.Name
                SendStringToExecute("PELTELIN_EMX_Draw_ellipse ", True, False, False)
            Case ToolStripButtonDrawEllipseArc.Name
                SendStringToExecute("PELTELIN_EMX_Draw_ellipse_a ", True, False, False)
            Case ToolStripButtonInsertBlock.Name
                ' Cleared only for block insertion; the other buttons leave LoopBlockCommand as it
                ' is.
                LoopBlockCommand = False
                SendStringToExecute("PELTELIN_EMX_Draw_block ", True, False, False)
            Case ToolStripButtonOffset.Name
                SendStringToExecute("PELTELIN_EMX_Draw_offset ", True, False, False)
            Case ToolStripButtonMLine.Name
                SendStringToExecute("PELTELIN_EMX_Draw_mline ", True, False, False)
        End Select
        ' Runs after the command is queued, whichever button was pressed.
        UndockedSetFocusToDocument()

    End Sub

    ''' <summary>
    ''' Command body for a line. A set isDummyCommand is consumed by clearing it, and that call
    ''' draws nothing. Otherwise it calls UnderEMXInfluence(False) and then SendDrawCommand with the
    ''' native command and the expected entity type name.
    ''' </summary>
    Shared Sub Draw_line()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        SendDrawCommand("_line ", AC.AcDbLine.ToString)
    End Sub

    Shared Sub Draw_pline()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        SendDrawCommand("_pline ", AC.AcDbPolyline.ToString)
    End Sub

    Shared Sub Draw_polygon()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        ' Polygons are recorded as AcDbPolyline, as are polylines and rectangles.
        SendDrawCommand("_polygon ", AC.AcDbPolyline.ToString)
    End Sub

    Shared Sub Draw_circle()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        SendDrawCommand("_circle ", AC.AcDbCircle.ToString)
    End Sub

    Shared Sub Draw_spline()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        SendDrawCommand("_spline ", AC.AcDbSpline.ToString)
    End Sub

    Shared Sub Draw_retangle()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        ' Rectangles are sent with the AcDbPolyline type name.
        SendDrawCommand("_rectangle ", AC.AcDbPolyline.ToString)
    End Sub

    Shared Sub Draw_arc()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        SendDrawCommand("_arc ", AC.AcDbArc.ToString)
    End Sub

    Shared Sub Draw_ellipse()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        SendDrawCommand("_ellipse ", AC.AcDbEllipse.ToString)
    End Sub

    Shared Sub Draw_ellipse_a()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)
        ' Adds the _a option to the ellipse command, and the result is still recorded as
        ' AcDbEllipse.
        SendDrawCommand("_ellipse _a ", AC.AcDbEllipse.ToString)
    End Sub

#End Region

End Class
End Namespace
