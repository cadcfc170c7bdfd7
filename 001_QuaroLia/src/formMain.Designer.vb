<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TextBoxInput As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxOutput As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PanelInputOutput As System.Windows.Forms.Panel
    Friend WithEvents TabControlIRDITL As System.Windows.Forms.TabControl
    Friend WithEvents TabPageChangeList As System.Windows.Forms.TabPage
    Friend WithEvents ListViewChangeList As System.Windows.Forms.ListView
    Friend WithEvents OpenFileDialogStandards As System.Windows.Forms.OpenFileDialog
    Friend WithEvents OpenFileDialogInput As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialogOutput As System.Windows.Forms.SaveFileDialog
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SaveFileDialogITL_List As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialogTemplates As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCustomRules As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeaderItemNames As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderOriginalContent As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderNewContent As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPageExceptions As System.Windows.Forms.TabPage
    Friend WithEvents ListViewPointExceptions As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderExceptionItemName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderExceptionFeature As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderOriginalStyleConstraint As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderNewStyleConstraint As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderExceptionStyleConstraintName As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxFeatureDefinitionsConverted As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxStyleConstraintNamesConverted As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonChangePointData As System.Windows.Forms.Button
    Friend WithEvents ColumnHeaderType As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderOriginalMaterial As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderNewMaterial As System.Windows.Forms.ColumnHeader
    Friend WithEvents ComboBoxStyleConstraintNamesOriginal As System.Windows.Forms.ComboBox
    Friend WithEvents LabelStyleConstraint As System.Windows.Forms.Label
    Friend WithEvents LabelFeatureDefinition As System.Windows.Forms.Label
    Friend WithEvents ComboBoxFeatureDefinitionsOriginal As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItemReconvert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPageComponentExceptions As System.Windows.Forms.TabPage
    Friend WithEvents ListViewComponentExceptions As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents ButtonChangeComponentData As System.Windows.Forms.Button
    Friend WithEvents ComboBoxEndConditionTargetOriginal As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxEndConditionTargetConverted As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxMaterialsOriginal As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxMaterialsConverted As System.Windows.Forms.ComboBox
    Friend WithEvents SaveFileDialogMISAVAN As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ListViewAlignments As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderAlignmentName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFDOTSS2TargetName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFDOTSS3TargetName As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabControlMISAVAN As System.Windows.Forms.TabControl
    Friend WithEvents TabPageChangeListMISAVAN As System.Windows.Forms.TabPage
    Friend WithEvents TabPageExceptionsMISAVAN As System.Windows.Forms.TabPage
    Friend WithEvents ListViewMISAVANExceptions As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxTargetNamesOriginalExceptions As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxTargetNamesConvertedExceptions As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonChangeAlignmentDataExceptions As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents LabelAlignmentStyleExceptionNote As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripProgressSections As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripProgressBarParts As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripStatusLabelPartType As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TabPageProcessingLogIRDITL As System.Windows.Forms.TabPage
    Friend WithEvents ListViewLogIRDITL As System.Windows.Forms.ListView
    Friend WithEvents TabPageProcessingLogMISAVAN As System.Windows.Forms.TabPage
    Friend WithEvents ColumnHeaderExceptionsIRDITL As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewLogMISAVAN As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderExceptionsMISAVAN As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripStatusLabelTemplateOrTemplateDrop As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBarTemplateOrTemplateDrop As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ButtonCancelInputProcessing As System.Windows.Forms.Button
    Friend WithEvents ToolStripStatusLabelSubCategories As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressSubCategories As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ColumnHeaderChangeListPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderPointExceptionsPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderComponentExceptionsPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripMenuItemExportExceptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveFileDialogExceptions As System.Windows.Forms.SaveFileDialog
    Friend WithEvents TabControlCreateITLList As System.Windows.Forms.TabControl
    Friend WithEvents TabPageCreateITLList1 As System.Windows.Forms.TabPage
    Friend WithEvents TabControlLists As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents ListViewPointNames As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderPointNames As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ListViewComponentNames As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderComponentNames As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents ListBoxLibraryFileList As System.Windows.Forms.ListBox
    Friend WithEvents ButtonAddtoLibraryFileList As System.Windows.Forms.Button
    Friend WithEvents ButtonClearLibraryFileList As System.Windows.Forms.Button
    Friend WithEvents ButtonSavePointsList As System.Windows.Forms.Button
    Friend WithEvents ButtonProcessITLData As System.Windows.Forms.Button
    Friend WithEvents TabPageProcessingLogITL As System.Windows.Forms.TabPage
    Friend WithEvents ListViewLogITL As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripMenuItemCreateITLLists As System.Windows.Forms.ToolStripMenuItem

End Class
