Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

	Friend WithEvents OpenFileDialogPayitemsCustomDatabase As System.Windows.Forms.OpenFileDialog
	Friend WithEvents SaveFileDialogPayitemsCustomDatabase As System.Windows.Forms.SaveFileDialog
	Friend WithEvents ToolStripMenuItemInsert As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItemDelete As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents OrganizeFavoritesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripSeparatorBeginFavorites As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SplitContainerMainPayitemCategoriesAndListView As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeViewPayitems As System.Windows.Forms.TreeView
    Friend WithEvents ToolStripTextBoxFilter As System.Windows.Forms.ToolStripTextBox
	Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents ListViewFilteredPayitems As System.Windows.Forms.ListView
	Friend WithEvents ToolStripMenuItemSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonPayitemFilter As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ReapplyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemPlaceBlockGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorAssign As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemPlacementMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonOffset As System.Windows.Forms.ToolStripButton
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
	Friend WithEvents ToolStripSeparatorAdd As ToolStripSeparator
	Friend WithEvents ToolStripMenuItemAlternate As ToolStripMenuItem
	Friend WithEvents ToolStripDropDownButtonHelp As ToolStripDropDownButton
	Friend WithEvents ReadmeToolStripMenuItem As ToolStripMenuItem
	Friend WithEvents LogFileToolStripMenuItem As ToolStripMenuItem
	Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
End Class
End Namespace
