' A WinForms dialog that lists pay item exceptions for AutoCAD entities and lets the user inspect,
' zoom to, and fix them. Selecting a row stores its ObjectId in CurrentObject and highlights that
' entity. Double-clicking the list zooms to CurrentObject using the ZoomFactor chosen in the
' context menu. The remove and replace actions run on every checked row, then rebuild the list
' through LoadAndProcessEntities. The status bar shows "Ready" only when the rebuild and every
' per-item action return True.
Imports Autodesk.AutoCAD.DatabaseServices
Namespace EntityManagerCore
Public Class formPayItemExceptions
    Private CurrentObject As ObjectId

    ''' <summary>
    ''' The starting zoom matches the "1:2" menu entry, because the zoom menu handler stores the
    ''' number after the colon.
    ''' </summary>
    Private ZoomFactor As Double = 2.0 '1:2
    Private status As Boolean = True

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        Close()
    End Sub

    Private Sub formPayItemExceptions_Load(sender As Object, e As EventArgs) Handles Me.Load
        If LoadAndProcessEntities() Then
            ToolStripStatusLabelStatus.Text = "Ready"
        Else
            ToolStripStatusLabelStatus.Text = "Warning: Check log for errrors."
        End If
    End Sub

    Private Sub ListView_ZoomToObject(sender As Object, e As MouseEventArgs) Handles ListViewSelectedPayitems.MouseDoubleClick
        ' CurrentObject is only set when a row is selected, so a double-click before any selection
        ' does nothing.
        If Not CurrentObject.IsNull Then
            frmMain.DisplayObjectExtents(CurrentObject, ZoomFactor)
        End If
    End Sub

    Private Sub ToolStripMenuItemZoom_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemZoom4.Click,
                                                                                      ToolStripMenuItemZoom3.Click,
                                                                                      ToolStripMenuItemZoom2.Click,
                                                                                      ToolStripMenuItemZoom1.Click
        Dim TSMI As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' Menu texts have the form "1:N", so Values(1) is N. For example, "1:4" splits into
        ' {"1","4"} and Val gives 4.0. Val returns 0 for text that is not numeric.
        Dim Values() As String = TSMI.Text.Split(":")
        ZoomFactor = Val(Values(1))
        ' All four items are cleared and then only the clicked one is checked, so the entries act
        ' like radio buttons.
        ToolStripMenuItemZoom1.Checked = False
        ToolStripMenuItemZoom2.Checked = False
        ToolStripMenuItemZoom3.Checked = False
        ToolStripMenuItemZoom4.Checked = False
        TSMI.Checked = True
    End Sub

    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewSelectedPayitems.SelectedIndexChanged
        Dim SelectedList As ListView = ListViewSelectedPayitems
        ' The row's Tag must hold an ObjectIDEntityAttributes, or the CType below fails.
        If SelectedList.SelectedItems.Count > 0 Then
            'Obtain the information needed to restore the individual item

            Dim MyObject As ObjectIDEntityAttributes = CType(SelectedList.SelectedItems(0).Tag, ObjectIDEntityAttributes)
            CurrentObject = MyObject.ObjectId
            ' The previous highlight is removed before the new entity is highlighted.
            ' FlushGraphics redraws the drawing before the main form's properties are refreshed.
            Unhighlight()
            HighLight(CurrentObject)
            getEntityId(CurrentObject, True)
            Autodesk.AutoCAD.Internal.Utils.FlushGraphics()
            frmMain.RefreshProperties(Nothing, True)
        End If
    End Sub

    Private Sub ReplacePayItemToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReplacePayItemToolStripMenuItem.Click
        ' The same cancel call runs before the remove action.
        SendCancel_Command(2)
        Dim status As Boolean = True

        ' The handler stops early only when there is no SelectedPayitem and nothing is checked in
        ' the main form's list.
        If SelectedPayitem Is Nothing And frmMain.ListViewSelectedPayitems.CheckedItems.Count = 0 Then
            Beep()
            ed_WriteMessage("No pay item selected to assign.")
            Exit Sub
        End If
        For Each ItemWithExceptions As ListViewItem In ListViewSelectedPayitems.CheckedItems
            ' A failed row does not stop the loop. The failure is only recorded in the local
            ' status.
            If Not RemoveAndReplace(ItemWithExceptions) Then
                status = False
            End If
        Next
        ' "And" evaluates both sides, so the list is reloaded even after a failed replacement.
        If LoadAndProcessEntities() And status Then
            ToolStripStatusLabelStatus.Text = "Ready"
        Else
            ToolStripStatusLabelStatus.Text = "Warning: Check log for errrors."
        End If
    End Sub

    Private Sub RemovePayItemToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemovePayItemToolStripMenuItem.Click
        SendCancel_Command(2)
        Dim status As Boolean = True
        For Each ItemWithExceptions As ListViewItem In ListViewSelectedPayitems.CheckedItems
            If Not RemoveOnly(ItemWithExceptions) Then
                status = False
            End If
        Next
        ' As with replace, the reload runs whatever the outcome of the removals.
        If LoadAndProcessEntities() And status Then
            ToolStripStatusLabelStatus.Text = "Ready"
        Else
            ToolStripStatusLabelStatus.Text = "Warning: Check log for errrors."
        End If
    End Sub

    Private Sub ToolStripMenuItemCheckNone_Click(sender As Object, e As EventArgs) Handles CheckNoneToolStripMenuItem.Click
        For Each item As ListViewItem In ListViewSelectedPayitems.Items
            item.Checked = False
        Next
    End Sub

    Private Sub ToolStripMenuItemCheckAll_Click(sender As Object, e As EventArgs) Handles CheckAllToolStripMenuItem.Click
        For Each item As ListViewItem In ListViewSelectedPayitems.Items
            item.Checked = True
        Next
    End Sub

    Private Sub ToolStripMenuItemCheckInverse_Click(sender As Object, e As EventArgs) Handles CheckInverseToolStripMenuItem.Click
        For Each item As ListViewItem In ListViewSelectedPayitems.Items
            item.Checked = Not item.Checked
        Next
    End Sub

    Private Sub ListViewSelectedPayitems_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListViewSelectedPayitems.ColumnClick
        Dim listView1 As ListView = CType(sender, ListView)

        With listView1
            ' Each header click flips the order. From the initial None the first click gives
            ' Ascending.
            If .Sorting = SortOrder.Ascending Then
                .Sorting = SortOrder.Descending
            Else
                .Sorting = SortOrder.Ascending
            End If

            ' The comparer is used for this one sort and then cleared.
            .ListViewItemSorter = New ListViewTextComparer(e.Column, listView1)
            .Sort()
            .ListViewItemSorter = Nothing
        End With

    End Sub

    Private Sub RefreshToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshToolStripMenuItem.Click
        ' Refresh uses the same status-label rule as the form's Load handler.
        If LoadAndProcessEntities() Then
            ToolStripStatusLabelStatus.Text = "Ready"
        Else
            ToolStripStatusLabelStatus.Text = "Warning: Check log for errrors."
        End If

    End Sub
End Class
End Namespace
