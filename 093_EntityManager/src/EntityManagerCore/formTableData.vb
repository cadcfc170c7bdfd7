Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Internal

Namespace EntityManagerCore
Public Class formTableData
    ''' <summary>
    ''' Currently selected object in the ListView.
    ''' </summary>
    Dim CurrentObject As ObjectId

    ''' <summary>
    ''' Global zoom scale factor.  Number >0 and <1 for Zoom-In.  Number >1 for Zoom-Out.
    ''' </summary>
    Dim ZoomFactor As Double = 2.0

    ''' <summary>
    ''' Form Load event.
    ''' </summary>
    Private Sub formTableData_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call OpenTransactionManager()
        Call OpenRegisteredApplicationTable()
    End Sub

    ''' <summary>
    ''' Load the model space objects into form ListView.
    ''' </summary>
    Private Sub ReloadModelSpaceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReloadModelSpaceToolStripMenuItem.Click
        Call OpenTransactionManager()
        Me.TabControlMain.SelectedTab = Me.TabPageAllObjects
    End Sub

    ''' <summary>
    ''' Load the Registered Applications into form ListView
    ''' </summary>
    Private Sub ReloadApplicationTableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReloadApplicationTableToolStripMenuItem.Click
        Call OpenRegisteredApplicationTable()
        Me.TabControlMain.SelectedTab = Me.TabPageRegisteredApplicationObjects
    End Sub

    ''' <summary>
    ''' Load the selection set objects into the form ListView.
    ''' </summary>
    Private Sub ButtonSelectionSet_Click(sender As Object, e As EventArgs) Handles LoadSelectionSetToolStripMenuItem.Click
        Me.TabControlMain.SelectedTab = Me.TabPageSelectionSetObjects
        ' The trailing space ends the command as Enter would.
        Call SendStringToExecute("PELTELIN_EMX_DebugSelection ", True, False, False)
    End Sub

    ''' <summary>
    ''' Handles user selection event of listview items.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewModalSpace.SelectedIndexChanged, ListViewSelectionSet.SelectedIndexChanged
        Dim List As ListView = DirectCast(sender, ListView)

        ' SelectedIndexChanged also fires when the old row is deselected, with nothing selected;
        ' that pass is skipped so CurrentObject keeps the last object.
        If List.SelectedItems.Count > 0 Then
            ' Each row's Tag must hold an ObjectId for this cast to succeed.
            Me.CurrentObject = CType(List.SelectedItems(0).Tag, ObjectId)
            Call Unhighlight()
            Call HighLight(Me.CurrentObject)
            Call getEntityId(Me.CurrentObject, True)
            Call Utils.FlushGraphics()
        End If
    End Sub

    ''' <summary>
    ''' TabControl selected tab changed event to show/hide the XData note based on selected tab.
    ''' </summary>
    Private Sub TabControl1_TabIndexChanged(sender As Object, e As EventArgs) Handles TabControlMain.SelectedIndexChanged, TabControlMain.TabIndexChanged
        ' The green-text XData note only applies to the object tabs.
        If Me.TabControlMain.SelectedTab Is Me.TabPageRegisteredApplicationObjects Then
            Me.ToolStripStatusLabel1.Visible = False
        Else
            Me.ToolStripStatusLabel1.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Zoom to selected object by double-clicking in the ListView.
    ''' </summary>
    Private Sub ListView_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListViewModalSpace.MouseDoubleClick, ListViewSelectionSet.MouseDoubleClick
        ' Double-click zooms to the last selected object; it stays Null until a row is picked.
        If Not Me.CurrentObject.IsNull Then
            frmMain.DisplayObjectExtents(Me.CurrentObject, ZoomFactor)
        End If
    End Sub

    ''' <summary>
    ''' Sets the Zoom Factor global variable.
    ''' </summary>
    Private Sub ToolStripMenuItemZoom_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemZoom1.Click, ToolStripMenuItemZoom2.Click, ToolStripMenuItemZoom3.Click, ToolStripMenuItemZoom4.Click
        Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim divisor() As String = item.Text.Split(":")
        ' The menu text must stay in "1:n" form; the number after the colon becomes the factor, so
        ' "1:3" gives 3.0. Text that Val cannot read gives 0.
        Me.ZoomFactor = Val(divisor(1))

        ' Clearing all four first keeps exactly one zoom item checked, like radio buttons.
        Me.ToolStripMenuItemZoom1.Checked = False
        Me.ToolStripMenuItemZoom2.Checked = False
        Me.ToolStripMenuItemZoom3.Checked = False
        Me.ToolStripMenuItemZoom4.Checked = False
        item.Checked = True
    End Sub
End Class
End Namespace
