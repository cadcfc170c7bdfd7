Namespace EntityManager
Partial Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ToolStripDropDownButtonHighlightOptions As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItemHighlightObjectsWithPayItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemHighlightObjectsWithoutPayItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemHighlightObjectsWithSelectedPayItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemToggleHighlightorShow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemClearHighlight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PanelAttributesOn As System.Windows.Forms.Panel
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemTestLayers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialogExportPayitems As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripDropDownButtonFile As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItemOpenPayitemDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSavePayitemDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSaveAsPayitemDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemExportPayitems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemImportDefault As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemVerifyEnvironment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextBoxDatabasePath As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripMenuItemRecentFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowDraftingItemsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemShowObjectProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonMLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSplitButtonLabelEntity As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripMenuItemIdentifyAreaFromLabel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPageAlignments As System.Windows.Forms.TabPage
    Friend WithEvents ButtonSelectAlignment As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxAlignmentSelection As System.Windows.Forms.ComboBox
    Friend WithEvents LabelAlignmentSelection As System.Windows.Forms.Label
    Friend WithEvents ButtonRefreshAlignments As System.Windows.Forms.Button
    Friend WithEvents ToolStripMenuItemIDAreaDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonFillRegion As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents TreeViewAlignments As System.Windows.Forms.TreeView
    Friend WithEvents ImageListAlignments As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolStripButtonFillRegion1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator

End Class
End Namespace
