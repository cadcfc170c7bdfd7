Namespace EntityManagerCore
Partial Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents OpenFileDialogPayitemsDatabase As OpenFileDialog
    Friend WithEvents ContextMenuStripTreeViewPayitem As ContextMenuStrip
    Friend WithEvents ToolStripMenuItemAddFavorites As ToolStripMenuItem
    Friend WithEvents ExpandSelectedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CollapseSelectedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CollapseToComponentsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ExpandAllToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImageListEntity As ImageList
    Friend WithEvents ToolStripMain As ToolStrip
    Friend WithEvents ToolStripDraw As ToolStrip
    Friend WithEvents ToolStripButtonDrawLine As ToolStripButton
    Friend WithEvents ToolStripButtonDrawPolyline As ToolStripButton
    Friend WithEvents ToolStripButtonDrawPolygon As ToolStripButton
    Friend WithEvents ToolStripButtonDrawRectangle As ToolStripButton
    Friend WithEvents ToolStripButtonDrawArc As ToolStripButton
    Friend WithEvents ToolStripButtonDrawCircle As ToolStripButton
    Friend WithEvents ToolStripButtonDrawSpline As ToolStripButton
    Friend WithEvents ToolStripButtonDrawEllipse As ToolStripButton
    Friend WithEvents ToolStripButtonDrawEllipseArc As ToolStripButton
    Friend WithEvents ToolStripButtonInsertBlock As ToolStripButton
    Friend WithEvents ToolStripContainer1 As ToolStripContainer
    Friend WithEvents ToolStripMenuItem5 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents ToolStripButtonSearch As ToolStripButton
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents ContextMenuStripListViewPayitem As ContextMenuStrip
    Friend WithEvents ToolStripMenuItemAddFavorites2 As ToolStripMenuItem
    Friend WithEvents FavoritesToolStripDropDownButton As ToolStripDropDownButton
    Friend WithEvents AddToFavoritesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveFromFavoritesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SelectItemToRemoveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripTextBoxSearch As ToolStripTextBox
    Friend WithEvents ToolStripSeparatorAlternate As ToolStripSeparator
End Class
End Namespace
