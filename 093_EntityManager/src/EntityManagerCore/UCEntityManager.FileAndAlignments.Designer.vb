Imports System.Windows.Forms

Namespace EntityManagerCore
Partial Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ToolStripSeparatorExport As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemShowToolstripsTooltips As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorPlacement As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemAssignPayitem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemAssignPayitemToArea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemTestBlocks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripDropDownButtonHighlightOptions As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItemHighlightObjectsWithPayItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemHighlightObjectsWithoutPayItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemHighlightObjectsWithSelectedPayItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemToggleHighlightorShow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemClearHighlight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PanelAttributesOn As Panel
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemTestLayers As ToolStripMenuItem
    Friend WithEvents SaveFileDialogExportPayitems As SaveFileDialog
    Friend WithEvents ToolStripSeparator21 As ToolStripSeparator
    Friend WithEvents ToolStripDropDownButtonFile As ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItemOpenPayitemDatabase As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSavePayitemDatabase As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSaveAsPayitemDatabase As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemExportPayitems As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator23 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemImportDefault As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemVerifyEnvironment As ToolStripMenuItem
    Friend WithEvents TextBoxDatabasePath As TextBox
    Friend WithEvents ToolStripMenuItemRecentFiles As ToolStripMenuItem
    Friend WithEvents ShowDraftingItemsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemShowObjectProperties As ToolStripMenuItem
    Friend WithEvents ToolStripButtonMLine As ToolStripButton
    Friend WithEvents ToolStripSplitButtonLabelEntity As ToolStripSplitButton
    Friend WithEvents ToolStripMenuItemIdentifyAreaFromLabel As ToolStripMenuItem
    Friend WithEvents TabPageAlignments As TabPage
    Friend WithEvents ButtonSelectAlignment As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents ComboBoxAlignmentSelection As ComboBox
    Friend WithEvents LabelAlignmentSelection As Label
End Class
End Namespace
