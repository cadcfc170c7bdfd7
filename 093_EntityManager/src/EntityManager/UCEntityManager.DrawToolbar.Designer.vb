Namespace EntityManager
Partial Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents OpenFileDialogPayitemsDatabase As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ContextMenuStripTreeViewPayitem As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemAddFavorites As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpandSelectedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollapseSelectedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollapseToComponentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExpandAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageListEntity As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripMain As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDraw As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonDrawLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDrawPolyline As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDrawPolygon As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDrawRectangle As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDrawArc As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDrawCircle As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDrawSpline As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDrawEllipse As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDrawEllipseArc As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonInsertBlock As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenuStripListViewPayitem As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemAddFavorites2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FavoritesToolStripDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents AddToFavoritesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveFromFavoritesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectItemToRemoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripTextBoxSearch As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparatorAlternate As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents ContextMenuStripHelp As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolTipsGeneral As System.Windows.Forms.ToolTip

End Class
End Namespace
