' Lists pay item entries in a ListView so the user can inspect, zoom to, and strip or replace
' their pay items in bulk. LoadAndProcessEntities fills the list and reports success, and it runs
' on load, on refresh and after each bulk edit. Choosing a row stores its ObjectId in
' CurrentObject and highlights it, and a later double-click zooms to that stored object. The
' replace and remove handlers act only on checked rows, not the selected one. Any False result
' from the per-row work or the reload switches the status label to a warning.
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports EntityManager.moduleXData
Imports System.Configuration
Imports EntityManager.moduleMain

Namespace EntityManager
Public Class formPayItemExceptions
    ''' <summary>
    ''' Stays Null until a row is first selected, so a double-click before then does nothing. After
    ''' that it keeps the last selected object even if the selection is cleared.
    ''' </summary>
    Dim CurrentObject As ObjectId
    ''' <summary>
    ''' Margin passed to DisplayObjectExtents on double-click. It starts at 2 and is replaced by
    ''' whichever zoom menu item is clicked.
    ''' </summary>
    Dim ZoomFactor As Double = 2
    Dim status As Boolean = True

    Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub formPayItemExceptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If LoadAndProcessEntities() Then
            ToolStripStatusLabelStatus.Text = "Ready"
        Else
            ToolStripStatusLabelStatus.Text = "Warning: Check log for errrors."
        End If
    End Sub

    ''' <summary>
    ''' Zooms to the last object selected, not necessarily the row under the pointer.
    ''' </summary>
    Private Sub ListView_ZoomToObject(sender As Object, e As MouseEventArgs) Handles ListViewSelectedPayitems.MouseDoubleClick
        If CurrentObject.IsNull = False Then
            frmMain.DisplayObjectExtents(CurrentObject, ZoomFactor)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all four zoom items and keeps them acting like radio buttons: it unchecks
    ''' all four and then checks the one that was clicked.
    ''' </summary>
    Private Sub ToolStripMenuItemZoom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemZoom1.Click, ToolStripMenuItemZoom2.Click, ToolStripMenuItemZoom3.Click, ToolStripMenuItemZoom4.Click
        Dim senderToolStripMenuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        Dim tempText() As String = senderToolStripMenuItem.Text.Split(":"c)
        ' Takes the text after the first colon as the factor. For example "Zoom: 3" splits into
        ' "Zoom" and " 3", and Val skips the space to give 3.
        ZoomFactor = Val(tempText(1))
        ToolStripMenuItemZoom1.Checked = False
        ToolStripMenuItemZoom2.Checked = False
        ToolStripMenuItemZoom3.Checked = False
        ToolStripMenuItemZoom4.Checked = False
        senderToolStripMenuItem.Checked = True
    End Sub

    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewSelectedPayitems.SelectedIndexChanged
        With ListViewSelectedPayitems
            If .SelectedItems.Count > 0 Then
                ' Only the first selected row counts, and its Tag must hold an
                ' ObjectIDEntityAttributes for the cast to succeed.
                CurrentObject = (DirectCast(.SelectedItems(0).Tag, ObjectIDEntityAttributes)).ObjectId
                ' Unhighlight runs before HighLight so the previously chosen entity does not stay
                ' highlighted alongside the new one.
                Unhighlight()
                HighLight(CurrentObject)
                getEntityId(CurrentObject, True)
                ' Forces the highlight change to be drawn now instead of waiting for the editor's
                ' next redraw.
                Autodesk.AutoCAD.Internal.Utils.FlushGraphics()
                frmMain.RefreshProperties(Nothing, True)
            End If
        End With
    End Sub

    Private Sub ReplacePayItemToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReplacePayItemToolStripMenuItem.Click
        SendCancel_Command(2)
        Dim status As Boolean = True
        ' The early exit happens only when no pay item is selected and the main form's list has
        ' nothing checked.
        If SelectedPayitem Is Nothing And frmMain.ListViewSelectedPayitems.CheckedItems.Count = 0 Then
            Beep()
            ed_WriteMessage("No pay item selected to assign.")
            Exit Sub
        End If
        For Each LVItm As ListViewItem In ListViewSelectedPayitems.CheckedItems
            If RemoveAndReplace(LVItm) = False Then
                status = False
            End If
        Next
        ' Because the non-short-circuiting And is used, the list is reloaded even when some
        ' replacements failed. A reload failure and a row failure both produce the same warning.
        If LoadAndProcessEntities() And status = True Then
            ToolStripStatusLabelStatus.Text = "Ready"
        Else
            ToolStripStatusLabelStatus.Text = "Warning: Check log for errrors."
        End If
    End Sub

    Private Sub RemovePayItemToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RemovePayItemToolStripMenuItem.Click
        SendCancel_Command(2)
        Dim status As Boolean = True
        ' Every checked row is attempted, and a failure does not stop the loop.
        For Each LVItm As ListViewItem In ListViewSelectedPayitems.CheckedItems
            If RemoveOnly(LVItm) = False Then
                status = False
            End If
        Next
        If LoadAndProcessEntities() And status = True Then
            ToolStripStatusLabelStatus.Text = "Ready"
        Else
            ToolStripStatusLabelStatus.Text = "Warning: Check log for errrors."
        End If
    End Sub

    Private Sub ToolStripMenuItemCheckNone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckNoneToolStripMenuItem.Click
        For Each currentListViewItem As ListViewItem In ListViewSelectedPayitems.Items
            currentListViewItem.Checked = False
        Next
    End Sub

    Private Sub ToolStripMenuItemCheckAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckAllToolStripMenuItem.Click
        For Each currentListViewItem As ListViewItem In ListViewSelectedPayitems.Items
            currentListViewItem.Checked = True
        Next
    End Sub

    Private Sub ToolStripMenuItemCheckInverse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckInverseToolStripMenuItem.Click
        For Each currentListViewItem As ListViewItem In ListViewSelectedPayitems.Items
            currentListViewItem.Checked = Not currentListViewItem.Checked
        Next
    End Sub

    Private Sub ListViewSelectedPayitems_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewSelectedPayitems.ColumnClick
        '' Set the ListViewItemSorter property to a new ListViewItemComparer
        '' object. Setting this property immediately sorts the 
        '' ListView using the ListViewItemComparer object.

        Dim myListView As ListView = DirectCast(sender, ListView)
        With myListView
            ' The sort order flips on every header click, whichever column was clicked. Clicking a
            ' new column therefore sorts it in the opposite order to the previous sort.
            If .Sorting = SortOrder.Ascending Then
                .Sorting = SortOrder.Descending
            Else
                .Sorting = SortOrder.Ascending
            End If
            .ListViewItemSorter = New ListViewTextComparer(e.Column, myListView)
            .Sort()
            ' The sorter is cleared after sorting so that items added by a later reload are not
            ' sorted again automatically.
            .ListViewItemSorter = Nothing
        End With
    End Sub

    Private Sub RefreshToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RefreshToolStripMenuItem.Click
        If LoadAndProcessEntities() Then
            ToolStripStatusLabelStatus.Text = "Ready"
        Else
            ToolStripStatusLabelStatus.Text = "Warning: Check log for errrors."
        End If
    End Sub
End Class
End Namespace
