Namespace EntityManager
Partial Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageCategories As System.Windows.Forms.TabPage
    Friend WithEvents TabPageXData As System.Windows.Forms.TabPage
    Friend WithEvents TabPageSelected As System.Windows.Forms.TabPage
    Friend WithEvents ToolStripContainer2 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents ListViewPayitems As System.Windows.Forms.ListView
    Friend WithEvents ToolStripDropDownButtonView As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ShowCategoriesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HideCategoriesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HorizontalViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListViewSelectedPayitems As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenuStripEntityPayItems As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectPayItemsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStripSelectedPayItems As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemAppendsPayItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemReplacePayItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemMoveTop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemMoveDown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemRemovePayitem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListViewProperties As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents ComboBoxRegAppNames As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripMenuItemExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialogExportCSV As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolStripSeparatorExport As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemShowToolstripsTooltips As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorPlacement As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemAssignPayitem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemAssignPayitemToArea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemTestBlocks As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
