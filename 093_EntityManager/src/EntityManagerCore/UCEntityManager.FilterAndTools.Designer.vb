Namespace EntityManagerCore
Partial Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ToolStripMenuItemEdit As ToolStripMenuItem
    Friend WithEvents ColorDialog1 As ColorDialog
    Friend WithEvents ContextMenuStripHelp As ContextMenuStrip
    Friend WithEvents ToolTipsGeneral As ToolTip
    Friend WithEvents OpenFileDialogPayitemsCustomDatabase As OpenFileDialog
    Friend WithEvents SaveFileDialogPayitemsCustomDatabase As SaveFileDialog
    Friend WithEvents ToolStripMenuItemInsert As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemDelete As ToolStripMenuItem
    Friend WithEvents OrganizeFavoritesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorBeginFavorites As ToolStripSeparator
    Friend WithEvents SplitContainerMainPayitemCategoriesAndListView As SplitContainer
    Friend WithEvents TreeViewPayitems As TreeView
    Friend WithEvents ToolStripTextBoxFilter As ToolStripTextBox
    Friend WithEvents ToolStripSeparator12 As ToolStripSeparator
    Friend WithEvents ListViewFilteredPayitems As ListView
    Friend WithEvents ToolStripMenuItemSelect As ToolStripMenuItem
    Friend WithEvents ToolStripButtonPayitemFilter As ToolStripSplitButton
    Friend WithEvents ReapplyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemPlaceBlockGroup As ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorAssign As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemPlacementMode As ToolStripMenuItem
    Friend WithEvents ToolStripButtonOffset As ToolStripButton
    Friend WithEvents ToolStripSearch As ToolStrip
    Friend WithEvents ToolStripButtonIdentifyPayitems As ToolStripButton
    Friend WithEvents ToolStripButtonShowProperties As ToolStripButton
    Friend WithEvents ToolStripButtonAddToSelected As ToolStripButton
    Friend WithEvents ToolStripSeparatorID As ToolStripSeparator
    Friend WithEvents ToolStripButtonAppendsPayitems As ToolStripButton
    Friend WithEvents ToolStripButtonReplacePayitems As ToolStripButton
    Friend WithEvents ToolStripButtonRemovesPayitems As ToolStripButton
    Friend WithEvents ToolStripButtonEditPayItems As ToolStripButton
    Friend WithEvents ToolStripDropDownButtonTools As ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItemShowLayerWarning As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemShowDrawingTools As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemOptions As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemPavementMarkingTool As ToolStripMenuItem
End Class
End Namespace
