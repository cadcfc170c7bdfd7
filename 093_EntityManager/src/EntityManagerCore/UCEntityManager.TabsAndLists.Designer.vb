Namespace EntityManagerCore
Partial Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ToolStripSeparatorAdd As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemAlternate As ToolStripMenuItem
    Friend WithEvents ToolStripDropDownButtonHelp As ToolStripDropDownButton
    Friend WithEvents ReadmeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LogFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPageCategories As TabPage
    Friend WithEvents TabPageXData As TabPage
    Friend WithEvents TabPageSelected As TabPage
    Friend WithEvents ToolStripContainer2 As ToolStripContainer
    Friend WithEvents ListViewPayitems As ListView
    Friend WithEvents ToolStripDropDownButtonView As ToolStripDropDownButton
    Friend WithEvents ShowCategoriesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HideCategoriesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents HorizontalViewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ListViewSelectedPayitems As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ContextMenuStripEntityPayItems As ContextMenuStrip
    Friend WithEvents SelectPayItemsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuStripSelectedPayItems As ContextMenuStrip
    Friend WithEvents ToolStripMenuItemAppendsPayItems As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemReplacePayItems As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemMoveTop As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemMoveUp As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemMoveDown As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemRemovePayitem As ToolStripMenuItem
    Friend WithEvents ClearListToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ListViewProperties As ListView
    Friend WithEvents ColumnHeaderName As ColumnHeader
    Friend WithEvents ColumnHeaderValue As ColumnHeader
    Friend WithEvents ComboBoxRegAppNames As ComboBox
    Friend WithEvents ToolStripMenuItemExport As ToolStripMenuItem
    Friend WithEvents SaveFileDialogExportCSV As SaveFileDialog
End Class
End Namespace
