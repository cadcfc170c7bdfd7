' Shows drawing objects in tabbed list views and lets the user inspect and zoom to one of them.
' Loading the form runs the same two loaders that the Reload menu items call. Picking a row stores
' its ObjectId in CurrentObject, then highlights it and shows its xdata. A double-click zooms to
' that stored object using ZoomFactor, which the Zoom menu items set.
#Region "Imports"

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports Microsoft.VisualBasic.Constants

#End Region

Namespace EntityManager
Public Class formTableData
    Private CurrentObject As ObjectId
    ''' <summary>
    ''' Zoom multiplier used on double-click until a Zoom menu item replaces it.
    ''' </summary>
    Private ZoomFactor As Double = 2.0#

#Region "Form Load"
    Private Sub formTableData_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call OpenTransactionManager()
        Call OpenRegisteredApplicationTable()
    End Sub
#End Region

#Region "Menu"

    Private Sub ReloadModelSpaceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReloadModelSpaceToolStripMenuItem.Click
        Call OpenTransactionManager()
        TabControlMain.SelectedTab = TabPageAllObjects
    End Sub

    Private Sub ReloadApplicationTableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReloadApplicationTableToolStripMenuItem.Click
        Call OpenRegisteredApplicationTable()
        TabControlMain.SelectedTab = TabPageRegisteredApplicationObjects
    End Sub

    Private Sub ButtonSelectionSet_Click(sender As Object, e As EventArgs) Handles LoadSelectionSetToolStripMenuItem.Click
        TabControlMain.SelectedTab = TabPageSelectionSetObjects
        ' Queues a command string instead of building the selection set here, so the selection-set
        ' list is filled by whatever that command runs.
        Call SendStringToExecute("PELTELIN_EMX_DebugSelection ", True, False, False)
    End Sub

#End Region

#Region "List View"
    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewSelectionSet.SelectedIndexChanged, ListViewModalSpace.SelectedIndexChanged
        Dim lvSelected As ListView = sender
        If lvSelected.SelectedItems.Count > 0 Then

            ' Each row's Tag must hold an ObjectId.
            CurrentObject = lvSelected.SelectedItems(0).Tag

            ' Highlight object
            Call Unhighlight()
            Call HighLight(CurrentObject)
            Call getEntityId(CurrentObject, True) 'display xData
            Call Autodesk.AutoCAD.Internal.Utils.FlushGraphics()
        End If
    End Sub

    Private Sub TabControl1_TabIndexChanged(sender As Object, e As EventArgs) Handles TabControlMain.SelectedIndexChanged
        If TabControlMain.SelectedTab Is TabPageRegisteredApplicationObjects Then
            ' The status label is hidden only on the registered application tab.
            ToolStripStatusLabel1.Visible = False
        Else
            ToolStripStatusLabel1.Visible = True
        End If
    End Sub

    Private Sub ListView_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListViewSelectionSet.MouseDoubleClick, ListViewModalSpace.MouseDoubleClick
        '----------- zoom to the object if double click
        If CurrentObject.IsNull = False Then
            Call frmMain.DisplayObjectExtents(CurrentObject, ZoomFactor)
        End If
    End Sub

    Private Sub ToolStripMenuItemZoom_Click(sender As Object, e As EventArgs) Handles _
    ToolStripMenuItemZoom1.Click,
    ToolStripMenuItemZoom2.Click,
    ToolStripMenuItemZoom3.Click,
    ToolStripMenuItemZoom4.Click

        Dim zoom As ToolStripMenuItem = sender
        ' Item text such as "Zoom: 3" splits into "Zoom" and " 3", and Val(" 3") gives 3; text
        ' without a colon fails at index 1, and non-numeric text gives 0.
        Dim stringValues As String() = zoom.Text.Split(":")
        ZoomFactor = Val(stringValues(1))
        ' Unchecking all four items before checking the clicked one leaves exactly one zoom choice
        ' checked.
        ToolStripMenuItemZoom1.Checked = False
        ToolStripMenuItemZoom2.Checked = False
        ToolStripMenuItemZoom3.Checked = False
        ToolStripMenuItemZoom4.Checked = False
        zoom.Checked = True

    End Sub
#End Region

End Class
End Namespace
