Partial Class formMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formMain))
        Me.TextBoxInput = New System.Windows.Forms.TextBox
        Me.TextBoxOutput = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.PanelInputOutput = New System.Windows.Forms.Panel
        Me.ButtonCancelInputProcessing = New System.Windows.Forms.Button
        Me.TabControlIRDITL = New System.Windows.Forms.TabControl
        Me.TabPageChangeList = New System.Windows.Forms.TabPage
        Me.ListViewChangeList = New System.Windows.Forms.ListView
        Me.ColumnHeaderItemNames = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderOriginalContent = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderNewContent = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderOriginalStyleConstraint = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderNewStyleConstraint = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderOriginalMaterial = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderNewMaterial = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderType = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderChangeListPath = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.TabPageExceptions = New System.Windows.Forms.TabPage
        Me.ListViewPointExceptions = New System.Windows.Forms.ListView
        Me.ColumnHeaderExceptionItemName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderExceptionFeature = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderExceptionStyleConstraintName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderPointExceptionsPath = New System.Windows.Forms.ColumnHeader
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.ButtonChangePointData = New System.Windows.Forms.Button
        Me.ComboBoxStyleConstraintNamesOriginal = New System.Windows.Forms.ComboBox
        Me.ComboBoxStyleConstraintNamesConverted = New System.Windows.Forms.ComboBox
        Me.LabelStyleConstraint = New System.Windows.Forms.Label
        Me.LabelFeatureDefinition = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ComboBoxFeatureDefinitionsOriginal = New System.Windows.Forms.ComboBox
        Me.ComboBoxFeatureDefinitionsConverted = New System.Windows.Forms.ComboBox
        Me.TabPageComponentExceptions = New System.Windows.Forms.TabPage
        Me.ListViewComponentExceptions = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderComponentExceptionsPath = New System.Windows.Forms.ColumnHeader
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.ComboBoxMaterialsOriginal = New System.Windows.Forms.ComboBox
        Me.ComboBoxMaterialsConverted = New System.Windows.Forms.ComboBox
        Me.ButtonChangeComponentData = New System.Windows.Forms.Button
        Me.ComboBoxEndConditionTargetOriginal = New System.Windows.Forms.ComboBox
        Me.ComboBoxEndConditionTargetConverted = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.TabPageProcessingLogIRDITL = New System.Windows.Forms.TabPage
        Me.ListViewLogIRDITL = New System.Windows.Forms.ListView
        Me.ColumnHeaderExceptionsIRDITL = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.OpenFileDialogStandards = New System.Windows.Forms.OpenFileDialog
        Me.OpenFileDialogInput = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialogOutput = New System.Windows.Forms.SaveFileDialog
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressSections = New System.Windows.Forms.ToolStripProgressBar
        Me.ToolStripStatusLabelSubCategories = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressSubCategories = New System.Windows.Forms.ToolStripProgressBar
        Me.ToolStripStatusLabelTemplateOrTemplateDrop = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBarTemplateOrTemplateDrop = New System.Windows.Forms.ToolStripProgressBar
        Me.ToolStripStatusLabelPartType = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBarParts = New System.Windows.Forms.ToolStripProgressBar
        Me.SaveFileDialogITL_List = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialogTemplates = New System.Windows.Forms.OpenFileDialog
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItemSave = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItemExit = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemTools = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemCreateITLLists = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemCustomRules = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemReconvert = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItemExportExceptions = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SearchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveFileDialogMISAVAN = New System.Windows.Forms.SaveFileDialog
        Me.ListViewAlignments = New System.Windows.Forms.ListView
        Me.ColumnHeaderAlignmentName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderFDOTSS2TargetName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderFDOTSS3TargetName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.TabControlMISAVAN = New System.Windows.Forms.TabControl
        Me.TabPageChangeListMISAVAN = New System.Windows.Forms.TabPage
        Me.TabPageExceptionsMISAVAN = New System.Windows.Forms.TabPage
        Me.ListViewMISAVANExceptions = New System.Windows.Forms.ListView
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.LabelAlignmentStyleExceptionNote = New System.Windows.Forms.Label
        Me.ComboBoxTargetNamesOriginalExceptions = New System.Windows.Forms.ComboBox
        Me.ComboBoxTargetNamesConvertedExceptions = New System.Windows.Forms.ComboBox
        Me.ButtonChangeAlignmentDataExceptions = New System.Windows.Forms.Button
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.TabPageProcessingLogMISAVAN = New System.Windows.Forms.TabPage
        Me.ListViewLogMISAVAN = New System.Windows.Forms.ListView
        Me.ColumnHeaderExceptionsMISAVAN = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonAddtoLibraryFileList = New System.Windows.Forms.Button
        Me.ButtonClearLibraryFileList = New System.Windows.Forms.Button
        Me.ButtonSavePointsList = New System.Windows.Forms.Button
        Me.ButtonProcessITLData = New System.Windows.Forms.Button
        Me.SaveFileDialogExceptions = New System.Windows.Forms.SaveFileDialog
        Me.TabControlCreateITLList = New System.Windows.Forms.TabControl
        Me.TabPageCreateITLList1 = New System.Windows.Forms.TabPage
        Me.TabControlLists = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.ListViewPointNames = New System.Windows.Forms.ListView
        Me.ColumnHeaderPointNames = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.ListViewComponentNames = New System.Windows.Forms.ListView
        Me.ColumnHeaderComponentNames = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.ListBoxLibraryFileList = New System.Windows.Forms.ListBox
        Me.TabPageProcessingLogITL = New System.Windows.Forms.TabPage
        Me.ListViewLogITL = New System.Windows.Forms.ListView
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.PanelInputOutput.SuspendLayout()
        Me.TabControlIRDITL.SuspendLayout()
        Me.TabPageChangeList.SuspendLayout()
        Me.TabPageExceptions.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.TabPageComponentExceptions.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TabPageProcessingLogIRDITL.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControlMISAVAN.SuspendLayout()
        Me.TabPageChangeListMISAVAN.SuspendLayout()
        Me.TabPageExceptionsMISAVAN.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TabPageProcessingLogMISAVAN.SuspendLayout()
        Me.TabControlCreateITLList.SuspendLayout()
        Me.TabPageCreateITLList1.SuspendLayout()
        Me.TabControlLists.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabPageProcessingLogITL.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBoxInput
        '
        Me.TextBoxInput.Location = New System.Drawing.Point(65, 5)
        Me.TextBoxInput.Name = "TextBoxInput"
        Me.TextBoxInput.ReadOnly = True
        Me.TextBoxInput.Size = New System.Drawing.Size(421, 20)
        Me.TextBoxInput.TabIndex = 4
        '
        'TextBoxOutput
        '
        Me.TextBoxOutput.Location = New System.Drawing.Point(65, 28)
        Me.TextBoxOutput.Name = "TextBoxOutput"
        Me.TextBoxOutput.Size = New System.Drawing.Size(421, 20)
        Me.TextBoxOutput.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "INPUT"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "OUTPUT"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PanelInputOutput
        '
        Me.PanelInputOutput.Controls.Add(Me.ButtonCancelInputProcessing)
        Me.PanelInputOutput.Controls.Add(Me.Label3)
        Me.PanelInputOutput.Controls.Add(Me.Label2)
        Me.PanelInputOutput.Controls.Add(Me.TextBoxOutput)
        Me.PanelInputOutput.Controls.Add(Me.TextBoxInput)
        Me.PanelInputOutput.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelInputOutput.Location = New System.Drawing.Point(0, 24)
        Me.PanelInputOutput.Name = "PanelInputOutput"
        Me.PanelInputOutput.Size = New System.Drawing.Size(976, 54)
        Me.PanelInputOutput.TabIndex = 9
        '
        'ButtonCancelInputProcessing
        '
        Me.ButtonCancelInputProcessing.ForeColor = System.Drawing.Color.Red
        Me.ButtonCancelInputProcessing.Location = New System.Drawing.Point(504, 4)
        Me.ButtonCancelInputProcessing.Name = "ButtonCancelInputProcessing"
        Me.ButtonCancelInputProcessing.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancelInputProcessing.TabIndex = 14
        Me.ButtonCancelInputProcessing.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.ButtonCancelInputProcessing, "Cancel Input Processing")
        Me.ButtonCancelInputProcessing.UseVisualStyleBackColor = True
        '
        'TabControlIRDITL
        '
        Me.TabControlIRDITL.Controls.Add(Me.TabPageChangeList)
        Me.TabControlIRDITL.Controls.Add(Me.TabPageExceptions)
        Me.TabControlIRDITL.Controls.Add(Me.TabPageComponentExceptions)
        Me.TabControlIRDITL.Controls.Add(Me.TabPageProcessingLogIRDITL)
        Me.TabControlIRDITL.Dock = System.Windows.Forms.DockStyle.Left
        Me.TabControlIRDITL.Location = New System.Drawing.Point(0, 78)
        Me.TabControlIRDITL.Name = "TabControlIRDITL"
        Me.TabControlIRDITL.SelectedIndex = 0
        Me.TabControlIRDITL.Size = New System.Drawing.Size(360, 361)
        Me.TabControlIRDITL.TabIndex = 10
        '
        'TabPageChangeList
        '
        Me.TabPageChangeList.Controls.Add(Me.ListViewChangeList)
        Me.TabPageChangeList.Location = New System.Drawing.Point(4, 22)
        Me.TabPageChangeList.Name = "TabPageChangeList"
        Me.TabPageChangeList.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageChangeList.Size = New System.Drawing.Size(352, 335)
        Me.TabPageChangeList.TabIndex = 0
        Me.TabPageChangeList.Text = "Conversion Detail"
        Me.TabPageChangeList.UseVisualStyleBackColor = True
        '
        'ListViewChangeList
        '
        Me.ListViewChangeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderItemNames, Me.ColumnHeaderOriginalContent, Me.ColumnHeaderNewContent, Me.ColumnHeaderOriginalStyleConstraint, Me.ColumnHeaderNewStyleConstraint, Me.ColumnHeaderOriginalMaterial, Me.ColumnHeaderNewMaterial, Me.ColumnHeaderType, Me.ColumnHeaderChangeListPath})
        Me.ListViewChangeList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewChangeList.FullRowSelect = True
        Me.ListViewChangeList.GridLines = True
        Me.ListViewChangeList.LabelWrap = False
        Me.ListViewChangeList.Location = New System.Drawing.Point(3, 3)
        Me.ListViewChangeList.Name = "ListViewChangeList"
        Me.ListViewChangeList.Size = New System.Drawing.Size(346, 329)
        Me.ListViewChangeList.TabIndex = 0
        Me.ListViewChangeList.UseCompatibleStateImageBehavior = False
        Me.ListViewChangeList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderItemNames
        '
        Me.ColumnHeaderItemNames.Text = "Item Name"
        Me.ColumnHeaderItemNames.Width = 140
        '
        'ColumnHeaderOriginalContent
        '
        Me.ColumnHeaderOriginalContent.DisplayIndex = 2
        Me.ColumnHeaderOriginalContent.Text = "Original Point Definition"
        Me.ColumnHeaderOriginalContent.Width = 140
        '
        'ColumnHeaderNewContent
        '
        Me.ColumnHeaderNewContent.DisplayIndex = 3
        Me.ColumnHeaderNewContent.Text = "New Point Definition"
        Me.ColumnHeaderNewContent.Width = 140
        '
        'ColumnHeaderOriginalStyleConstraint
        '
        Me.ColumnHeaderOriginalStyleConstraint.DisplayIndex = 4
        Me.ColumnHeaderOriginalStyleConstraint.Text = "Original Constraint Definition"
        Me.ColumnHeaderOriginalStyleConstraint.Width = 140
        '
        'ColumnHeaderNewStyleConstraint
        '
        Me.ColumnHeaderNewStyleConstraint.DisplayIndex = 5
        Me.ColumnHeaderNewStyleConstraint.Text = "New Constraint Definition"
        Me.ColumnHeaderNewStyleConstraint.Width = 140
        '
        'ColumnHeaderOriginalMaterial
        '
        Me.ColumnHeaderOriginalMaterial.DisplayIndex = 6
        Me.ColumnHeaderOriginalMaterial.Text = "Original Component Definition"
        Me.ColumnHeaderOriginalMaterial.Width = 140
        '
        'ColumnHeaderNewMaterial
        '
        Me.ColumnHeaderNewMaterial.DisplayIndex = 7
        Me.ColumnHeaderNewMaterial.Text = "New Component Definition"
        Me.ColumnHeaderNewMaterial.Width = 140
        '
        'ColumnHeaderType
        '
        Me.ColumnHeaderType.DisplayIndex = 1
        Me.ColumnHeaderType.Text = "Item Type"
        Me.ColumnHeaderType.Width = 80
        '
        'ColumnHeaderChangeListPath
        '
        Me.ColumnHeaderChangeListPath.Text = "Path"
        Me.ColumnHeaderChangeListPath.Width = 400
        '
        'TabPageExceptions
        '
        Me.TabPageExceptions.Controls.Add(Me.ListViewPointExceptions)
        Me.TabPageExceptions.Controls.Add(Me.Panel3)
        Me.TabPageExceptions.Location = New System.Drawing.Point(4, 22)
        Me.TabPageExceptions.Name = "TabPageExceptions"
        Me.TabPageExceptions.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageExceptions.Size = New System.Drawing.Size(352, 335)
        Me.TabPageExceptions.TabIndex = 2
        Me.TabPageExceptions.Text = "Point Exceptions"
        Me.TabPageExceptions.UseVisualStyleBackColor = True
        '
        'ListViewPointExceptions
        '
        Me.ListViewPointExceptions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderExceptionItemName, Me.ColumnHeaderExceptionFeature, Me.ColumnHeaderExceptionStyleConstraintName, Me.ColumnHeaderPointExceptionsPath})
        Me.ListViewPointExceptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewPointExceptions.FullRowSelect = True
        Me.ListViewPointExceptions.GridLines = True
        Me.ListViewPointExceptions.HideSelection = False
        Me.ListViewPointExceptions.LabelWrap = False
        Me.ListViewPointExceptions.Location = New System.Drawing.Point(3, 3)
        Me.ListViewPointExceptions.Name = "ListViewPointExceptions"
        Me.ListViewPointExceptions.Size = New System.Drawing.Size(346, 224)
        Me.ListViewPointExceptions.TabIndex = 1
        Me.ListViewPointExceptions.UseCompatibleStateImageBehavior = False
        Me.ListViewPointExceptions.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderExceptionItemName
        '
        Me.ColumnHeaderExceptionItemName.Text = "Point Name"
        Me.ColumnHeaderExceptionItemName.Width = 180
        '
        'ColumnHeaderExceptionFeature
        '
        Me.ColumnHeaderExceptionFeature.Text = "Point Definition"
        Me.ColumnHeaderExceptionFeature.Width = 180
        '
        'ColumnHeaderExceptionStyleConstraintName
        '
        Me.ColumnHeaderExceptionStyleConstraintName.Text = "Constraint Definition"
        Me.ColumnHeaderExceptionStyleConstraintName.Width = 180
        '
        'ColumnHeaderPointExceptionsPath
        '
        Me.ColumnHeaderPointExceptionsPath.Text = "Path "
        Me.ColumnHeaderPointExceptionsPath.Width = 400
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ButtonChangePointData)
        Me.Panel3.Controls.Add(Me.ComboBoxStyleConstraintNamesOriginal)
        Me.Panel3.Controls.Add(Me.ComboBoxStyleConstraintNamesConverted)
        Me.Panel3.Controls.Add(Me.LabelStyleConstraint)
        Me.Panel3.Controls.Add(Me.LabelFeatureDefinition)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.ComboBoxFeatureDefinitionsOriginal)
        Me.Panel3.Controls.Add(Me.ComboBoxFeatureDefinitionsConverted)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(3, 227)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(346, 105)
        Me.Panel3.TabIndex = 2
        '
        'ButtonChangePointData
        '
        Me.ButtonChangePointData.Location = New System.Drawing.Point(625, 64)
        Me.ButtonChangePointData.Name = "ButtonChangePointData"
        Me.ButtonChangePointData.Size = New System.Drawing.Size(75, 23)
        Me.ButtonChangePointData.TabIndex = 9
        Me.ButtonChangePointData.Text = "Apply"
        Me.ToolTip1.SetToolTip(Me.ButtonChangePointData, "Apply Point and Constraint Definitions to selected Point list items.")
        Me.ButtonChangePointData.UseVisualStyleBackColor = True
        '
        'ComboBoxStyleConstraintNamesOriginal
        '
        Me.ComboBoxStyleConstraintNamesOriginal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStyleConstraintNamesOriginal.FormattingEnabled = True
        Me.ComboBoxStyleConstraintNamesOriginal.Location = New System.Drawing.Point(375, 35)
        Me.ComboBoxStyleConstraintNamesOriginal.Name = "ComboBoxStyleConstraintNamesOriginal"
        Me.ComboBoxStyleConstraintNamesOriginal.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxStyleConstraintNamesOriginal.Sorted = True
        Me.ComboBoxStyleConstraintNamesOriginal.TabIndex = 7
        '
        'ComboBoxStyleConstraintNamesConverted
        '
        Me.ComboBoxStyleConstraintNamesConverted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStyleConstraintNamesConverted.FormattingEnabled = True
        Me.ComboBoxStyleConstraintNamesConverted.Location = New System.Drawing.Point(375, 65)
        Me.ComboBoxStyleConstraintNamesConverted.Name = "ComboBoxStyleConstraintNamesConverted"
        Me.ComboBoxStyleConstraintNamesConverted.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxStyleConstraintNamesConverted.Sorted = True
        Me.ComboBoxStyleConstraintNamesConverted.TabIndex = 7
        '
        'LabelStyleConstraint
        '
        Me.LabelStyleConstraint.AutoSize = True
        Me.LabelStyleConstraint.Location = New System.Drawing.Point(436, 10)
        Me.LabelStyleConstraint.Name = "LabelStyleConstraint"
        Me.LabelStyleConstraint.Size = New System.Drawing.Size(101, 13)
        Me.LabelStyleConstraint.TabIndex = 8
        Me.LabelStyleConstraint.Text = "Constraint Definition"
        '
        'LabelFeatureDefinition
        '
        Me.LabelFeatureDefinition.AutoSize = True
        Me.LabelFeatureDefinition.Location = New System.Drawing.Point(209, 10)
        Me.LabelFeatureDefinition.Name = "LabelFeatureDefinition"
        Me.LabelFeatureDefinition.Size = New System.Drawing.Size(78, 13)
        Me.LabelFeatureDefinition.TabIndex = 8
        Me.LabelFeatureDefinition.Text = "Point Definition"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(5, 39)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(89, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Original Definition"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 69)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "New Definition"
        '
        'ComboBoxFeatureDefinitionsOriginal
        '
        Me.ComboBoxFeatureDefinitionsOriginal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFeatureDefinitionsOriginal.FormattingEnabled = True
        Me.ComboBoxFeatureDefinitionsOriginal.Location = New System.Drawing.Point(137, 35)
        Me.ComboBoxFeatureDefinitionsOriginal.Name = "ComboBoxFeatureDefinitionsOriginal"
        Me.ComboBoxFeatureDefinitionsOriginal.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxFeatureDefinitionsOriginal.Sorted = True
        Me.ComboBoxFeatureDefinitionsOriginal.TabIndex = 6
        '
        'ComboBoxFeatureDefinitionsConverted
        '
        Me.ComboBoxFeatureDefinitionsConverted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFeatureDefinitionsConverted.FormattingEnabled = True
        Me.ComboBoxFeatureDefinitionsConverted.Location = New System.Drawing.Point(137, 65)
        Me.ComboBoxFeatureDefinitionsConverted.Name = "ComboBoxFeatureDefinitionsConverted"
        Me.ComboBoxFeatureDefinitionsConverted.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxFeatureDefinitionsConverted.Sorted = True
        Me.ComboBoxFeatureDefinitionsConverted.TabIndex = 6
        '
        'TabPageComponentExceptions
        '
        Me.TabPageComponentExceptions.Controls.Add(Me.ListViewComponentExceptions)
        Me.TabPageComponentExceptions.Controls.Add(Me.Panel4)
        Me.TabPageComponentExceptions.Location = New System.Drawing.Point(4, 22)
        Me.TabPageComponentExceptions.Name = "TabPageComponentExceptions"
        Me.TabPageComponentExceptions.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageComponentExceptions.Size = New System.Drawing.Size(352, 335)
        Me.TabPageComponentExceptions.TabIndex = 3
        Me.TabPageComponentExceptions.Text = "Component Exceptions"
        Me.TabPageComponentExceptions.UseVisualStyleBackColor = True
        '
        'ListViewComponentExceptions
        '
        Me.ListViewComponentExceptions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeaderComponentExceptionsPath})
        Me.ListViewComponentExceptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewComponentExceptions.FullRowSelect = True
        Me.ListViewComponentExceptions.GridLines = True
        Me.ListViewComponentExceptions.HideSelection = False
        Me.ListViewComponentExceptions.LabelWrap = False
        Me.ListViewComponentExceptions.Location = New System.Drawing.Point(3, 3)
        Me.ListViewComponentExceptions.Name = "ListViewComponentExceptions"
        Me.ListViewComponentExceptions.Size = New System.Drawing.Size(346, 224)
        Me.ListViewComponentExceptions.TabIndex = 2
        Me.ListViewComponentExceptions.UseCompatibleStateImageBehavior = False
        Me.ListViewComponentExceptions.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Component Name"
        Me.ColumnHeader1.Width = 180
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.DisplayIndex = 2
        Me.ColumnHeader3.Text = "Constraint Definition"
        Me.ColumnHeader3.Width = 180
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.DisplayIndex = 1
        Me.ColumnHeader4.Text = "Component Definition"
        Me.ColumnHeader4.Width = 180
        '
        'ColumnHeaderComponentExceptionsPath
        '
        Me.ColumnHeaderComponentExceptionsPath.Text = "Path"
        Me.ColumnHeaderComponentExceptionsPath.Width = 400
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.ComboBoxMaterialsOriginal)
        Me.Panel4.Controls.Add(Me.ComboBoxMaterialsConverted)
        Me.Panel4.Controls.Add(Me.ButtonChangeComponentData)
        Me.Panel4.Controls.Add(Me.ComboBoxEndConditionTargetOriginal)
        Me.Panel4.Controls.Add(Me.ComboBoxEndConditionTargetConverted)
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Controls.Add(Me.Label8)
        Me.Panel4.Controls.Add(Me.Label9)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(3, 227)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(346, 105)
        Me.Panel4.TabIndex = 3
        '
        'ComboBoxMaterialsOriginal
        '
        Me.ComboBoxMaterialsOriginal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMaterialsOriginal.FormattingEnabled = True
        Me.ComboBoxMaterialsOriginal.Location = New System.Drawing.Point(137, 35)
        Me.ComboBoxMaterialsOriginal.Name = "ComboBoxMaterialsOriginal"
        Me.ComboBoxMaterialsOriginal.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxMaterialsOriginal.Sorted = True
        Me.ComboBoxMaterialsOriginal.TabIndex = 10
        '
        'ComboBoxMaterialsConverted
        '
        Me.ComboBoxMaterialsConverted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMaterialsConverted.FormattingEnabled = True
        Me.ComboBoxMaterialsConverted.Location = New System.Drawing.Point(137, 65)
        Me.ComboBoxMaterialsConverted.Name = "ComboBoxMaterialsConverted"
        Me.ComboBoxMaterialsConverted.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxMaterialsConverted.Sorted = True
        Me.ComboBoxMaterialsConverted.TabIndex = 11
        '
        'ButtonChangeComponentData
        '
        Me.ButtonChangeComponentData.Location = New System.Drawing.Point(625, 64)
        Me.ButtonChangeComponentData.Name = "ButtonChangeComponentData"
        Me.ButtonChangeComponentData.Size = New System.Drawing.Size(75, 23)
        Me.ButtonChangeComponentData.TabIndex = 9
        Me.ButtonChangeComponentData.Text = "Apply"
        Me.ToolTip1.SetToolTip(Me.ButtonChangeComponentData, "Apply Component and Constraint Definitions to selected Component list items.")
        Me.ButtonChangeComponentData.UseVisualStyleBackColor = True
        '
        'ComboBoxEndConditionTargetOriginal
        '
        Me.ComboBoxEndConditionTargetOriginal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEndConditionTargetOriginal.FormattingEnabled = True
        Me.ComboBoxEndConditionTargetOriginal.Location = New System.Drawing.Point(375, 35)
        Me.ComboBoxEndConditionTargetOriginal.Name = "ComboBoxEndConditionTargetOriginal"
        Me.ComboBoxEndConditionTargetOriginal.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxEndConditionTargetOriginal.Sorted = True
        Me.ComboBoxEndConditionTargetOriginal.TabIndex = 7
        '
        'ComboBoxEndConditionTargetConverted
        '
        Me.ComboBoxEndConditionTargetConverted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEndConditionTargetConverted.FormattingEnabled = True
        Me.ComboBoxEndConditionTargetConverted.Location = New System.Drawing.Point(375, 65)
        Me.ComboBoxEndConditionTargetConverted.Name = "ComboBoxEndConditionTargetConverted"
        Me.ComboBoxEndConditionTargetConverted.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxEndConditionTargetConverted.Sorted = True
        Me.ComboBoxEndConditionTargetConverted.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(194, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Component Definition"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(436, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(101, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Constraint Definition"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(5, 39)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Original Definition"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(5, 69)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(76, 13)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "New Definition"
        '
        'TabPageProcessingLogIRDITL
        '
        Me.TabPageProcessingLogIRDITL.Controls.Add(Me.ListViewLogIRDITL)
        Me.TabPageProcessingLogIRDITL.Location = New System.Drawing.Point(4, 22)
        Me.TabPageProcessingLogIRDITL.Name = "TabPageProcessingLogIRDITL"
        Me.TabPageProcessingLogIRDITL.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageProcessingLogIRDITL.Size = New System.Drawing.Size(352, 335)
        Me.TabPageProcessingLogIRDITL.TabIndex = 4
        Me.TabPageProcessingLogIRDITL.Text = "Processing Log"
        Me.TabPageProcessingLogIRDITL.UseVisualStyleBackColor = True
        '
        'ListViewLogIRDITL
        '
        Me.ListViewLogIRDITL.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderExceptionsIRDITL})
        Me.ListViewLogIRDITL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewLogIRDITL.GridLines = True
        Me.ListViewLogIRDITL.Location = New System.Drawing.Point(3, 3)
        Me.ListViewLogIRDITL.Name = "ListViewLogIRDITL"
        Me.ListViewLogIRDITL.Size = New System.Drawing.Size(346, 329)
        Me.ListViewLogIRDITL.TabIndex = 1
        Me.ListViewLogIRDITL.UseCompatibleStateImageBehavior = False
        Me.ListViewLogIRDITL.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderExceptionsIRDITL
        '
        Me.ColumnHeaderExceptionsIRDITL.Text = "Error Messsages"
        Me.ColumnHeaderExceptionsIRDITL.Width = 800
        '
        'OpenFileDialogStandards
        '
        Me.OpenFileDialogStandards.FileName = "IRD-ITL_Conversion.xlsx"
        Me.OpenFileDialogStandards.Filter = "Excel files|*.xlsx|All files|*.*"
        Me.OpenFileDialogStandards.Title = "Locate PELTELIN MISAVAN/IRD/ITL Conversion Database"
        '
        'OpenFileDialogInput
        '
        Me.OpenFileDialogInput.Filter = "Input files (*.MISAVAN;*.IRD;*.ITL)|*.MISAVAN;*.IRD;*.ITL|All files|*.*"
        Me.OpenFileDialogInput.Title = "MISAVAN/IRD/ITL Input Filename"
        '
        'SaveFileDialogOutput
        '
        Me.SaveFileDialogOutput.Filter = "IRD files|*.ird|ITL files|*.itl|XML files|*.xml|All files|*.*"
        Me.SaveFileDialogOutput.Title = "Converted IRD/ITL Output Filename"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressSections, Me.ToolStripStatusLabelSubCategories, Me.ToolStripProgressSubCategories, Me.ToolStripStatusLabelTemplateOrTemplateDrop, Me.ToolStripProgressBarTemplateOrTemplateDrop, Me.ToolStripStatusLabelPartType, Me.ToolStripProgressBarParts})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 439)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(976, 22)
        Me.StatusStrip1.TabIndex = 11
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(961, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "Ready"
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'ToolStripProgressSections
        '
        Me.ToolStripProgressSections.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripProgressSections.Name = "ToolStripProgressSections"
        Me.ToolStripProgressSections.Size = New System.Drawing.Size(75, 16)
        Me.ToolStripProgressSections.Visible = False
        '
        'ToolStripStatusLabelSubCategories
        '
        Me.ToolStripStatusLabelSubCategories.Name = "ToolStripStatusLabelSubCategories"
        Me.ToolStripStatusLabelSubCategories.Size = New System.Drawing.Size(86, 17)
        Me.ToolStripStatusLabelSubCategories.Text = "Sub Categories"
        Me.ToolStripStatusLabelSubCategories.Visible = False
        '
        'ToolStripProgressSubCategories
        '
        Me.ToolStripProgressSubCategories.Name = "ToolStripProgressSubCategories"
        Me.ToolStripProgressSubCategories.Size = New System.Drawing.Size(75, 16)
        Me.ToolStripProgressSubCategories.Visible = False
        '
        'ToolStripStatusLabelTemplateOrTemplateDrop
        '
        Me.ToolStripStatusLabelTemplateOrTemplateDrop.Name = "ToolStripStatusLabelTemplateOrTemplateDrop"
        Me.ToolStripStatusLabelTemplateOrTemplateDrop.Size = New System.Drawing.Size(62, 17)
        Me.ToolStripStatusLabelTemplateOrTemplateDrop.Text = "Templates"
        Me.ToolStripStatusLabelTemplateOrTemplateDrop.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolStripStatusLabelTemplateOrTemplateDrop.Visible = False
        '
        'ToolStripProgressBarTemplateOrTemplateDrop
        '
        Me.ToolStripProgressBarTemplateOrTemplateDrop.Name = "ToolStripProgressBarTemplateOrTemplateDrop"
        Me.ToolStripProgressBarTemplateOrTemplateDrop.Size = New System.Drawing.Size(75, 16)
        Me.ToolStripProgressBarTemplateOrTemplateDrop.Visible = False
        '
        'ToolStripStatusLabelPartType
        '
        Me.ToolStripStatusLabelPartType.AutoSize = False
        Me.ToolStripStatusLabelPartType.Name = "ToolStripStatusLabelPartType"
        Me.ToolStripStatusLabelPartType.Size = New System.Drawing.Size(76, 17)
        Me.ToolStripStatusLabelPartType.Text = "Components"
        Me.ToolStripStatusLabelPartType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolStripStatusLabelPartType.Visible = False
        '
        'ToolStripProgressBarParts
        '
        Me.ToolStripProgressBarParts.Name = "ToolStripProgressBarParts"
        Me.ToolStripProgressBarParts.Size = New System.Drawing.Size(75, 16)
        Me.ToolStripProgressBarParts.Visible = False
        '
        'SaveFileDialogITL_List
        '
        Me.SaveFileDialogITL_List.DefaultExt = "csv"
        Me.SaveFileDialogITL_List.FileName = "ITL_List"
        Me.SaveFileDialogITL_List.Filter = "CSV files|*.csv|All files|*.*"
        Me.SaveFileDialogITL_List.Title = "Save ITL Listing to CSV Format"
        '
        'OpenFileDialogTemplates
        '
        Me.OpenFileDialogTemplates.Filter = "ITL files|*.itl|All files|*.*"
        Me.OpenFileDialogTemplates.Multiselect = True
        Me.OpenFileDialogTemplates.Title = "Select Template Libraries to Process"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolStripMenuItemTools, Me.EditToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(976, 24)
        Me.MenuStrip1.TabIndex = 12
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.ToolStripMenuItemOpen, Me.toolStripSeparator, Me.ToolStripMenuItemSave, Me.ToolStripMenuItemSaveAs, Me.toolStripSeparator1, Me.PrintToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.toolStripSeparator2, Me.ToolStripMenuItemExit})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Image = CType(resources.GetObject("NewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.NewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        Me.NewToolStripMenuItem.Visible = False
        '
        'ToolStripMenuItemOpen
        '
        Me.ToolStripMenuItemOpen.Image = CType(resources.GetObject("ToolStripMenuItemOpen.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItemOpen.Name = "ToolStripMenuItemOpen"
        Me.ToolStripMenuItemOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.ToolStripMenuItemOpen.Size = New System.Drawing.Size(146, 22)
        Me.ToolStripMenuItemOpen.Text = "&Open"
        Me.ToolStripMenuItemOpen.ToolTipText = "Show Open File dialog then change file type filter to select an MISAVAN/IRD/ITL file " & _
            "for loading."
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(143, 6)
        '
        'ToolStripMenuItemSave
        '
        Me.ToolStripMenuItemSave.Image = CType(resources.GetObject("ToolStripMenuItemSave.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItemSave.Name = "ToolStripMenuItemSave"
        Me.ToolStripMenuItemSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.ToolStripMenuItemSave.Size = New System.Drawing.Size(146, 22)
        Me.ToolStripMenuItemSave.Text = "&Save"
        Me.ToolStripMenuItemSave.ToolTipText = "Save the converted data to the specificied output file."
        '
        'ToolStripMenuItemSaveAs
        '
        Me.ToolStripMenuItemSaveAs.Name = "ToolStripMenuItemSaveAs"
        Me.ToolStripMenuItemSaveAs.Size = New System.Drawing.Size(146, 22)
        Me.ToolStripMenuItemSaveAs.Text = "Save &As"
        Me.ToolStripMenuItemSaveAs.ToolTipText = "Save the converted data to the output file of your choice."
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(143, 6)
        Me.toolStripSeparator1.Visible = False
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Image = CType(resources.GetObject("PrintToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.PrintToolStripMenuItem.Text = "&Print"
        Me.PrintToolStripMenuItem.Visible = False
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Image = CType(resources.GetObject("PrintPreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintPreviewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Pre&view"
        Me.PrintPreviewToolStripMenuItem.Visible = False
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(143, 6)
        '
        'ToolStripMenuItemExit
        '
        Me.ToolStripMenuItemExit.Name = "ToolStripMenuItemExit"
        Me.ToolStripMenuItemExit.Size = New System.Drawing.Size(146, 22)
        Me.ToolStripMenuItemExit.Text = "E&xit"
        '
        'ToolStripMenuItemTools
        '
        Me.ToolStripMenuItemTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemCreateITLLists, Me.ToolStripMenuItemCustomRules, Me.ToolStripMenuItemReconvert, Me.ToolStripMenuItem1, Me.ToolStripMenuItemExportExceptions})
        Me.ToolStripMenuItemTools.Name = "ToolStripMenuItemTools"
        Me.ToolStripMenuItemTools.Size = New System.Drawing.Size(48, 20)
        Me.ToolStripMenuItemTools.Text = "&Tools"
        '
        'ToolStripMenuItemCreateITLLists
        '
        Me.ToolStripMenuItemCreateITLLists.Image = CType(resources.GetObject("ToolStripMenuItemCreateITLLists.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemCreateITLLists.Name = "ToolStripMenuItemCreateITLLists"
        Me.ToolStripMenuItemCreateITLLists.Size = New System.Drawing.Size(166, 22)
        Me.ToolStripMenuItemCreateITLLists.Text = "&Create ITL Lists"
        '
        'ToolStripMenuItemCustomRules
        '
        Me.ToolStripMenuItemCustomRules.Name = "ToolStripMenuItemCustomRules"
        Me.ToolStripMenuItemCustomRules.Size = New System.Drawing.Size(166, 22)
        Me.ToolStripMenuItemCustomRules.Text = "Custom &Rules"
        Me.ToolStripMenuItemCustomRules.ToolTipText = "Load custom rules. Must use PELTELIN standard rules Excel file as template."
        '
        'ToolStripMenuItemReconvert
        '
        Me.ToolStripMenuItemReconvert.Name = "ToolStripMenuItemReconvert"
        Me.ToolStripMenuItemReconvert.Size = New System.Drawing.Size(166, 22)
        Me.ToolStripMenuItemReconvert.Text = "Re-Con&vert"
        Me.ToolStripMenuItemReconvert.ToolTipText = "Re-Load input data and convert using current [Custom] conversion rules."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(163, 6)
        '
        'ToolStripMenuItemExportExceptions
        '
        Me.ToolStripMenuItemExportExceptions.Name = "ToolStripMenuItemExportExceptions"
        Me.ToolStripMenuItemExportExceptions.Size = New System.Drawing.Size(166, 22)
        Me.ToolStripMenuItemExportExceptions.Text = "&Export Exceptions"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.toolStripSeparator3, Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.toolStripSeparator4, Me.SelectAllToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        Me.EditToolStripMenuItem.Visible = False
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.UndoToolStripMenuItem.Text = "&Undo"
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.RedoToolStripMenuItem.Text = "&Redo"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(141, 6)
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Image = CType(resources.GetObject("CutToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CutToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.CutToolStripMenuItem.Text = "Cu&t"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Image = CType(resources.GetObject("CopyToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.CopyToolStripMenuItem.Text = "&Copy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Image = CType(resources.GetObject("PasteToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PasteToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(141, 6)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select &All"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.IndexToolStripMenuItem, Me.SearchToolStripMenuItem, Me.toolStripSeparator5, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.ContentsToolStripMenuItem.Text = "&Contents"
        Me.ContentsToolStripMenuItem.Visible = False
        '
        'IndexToolStripMenuItem
        '
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.IndexToolStripMenuItem.Text = "&Index"
        Me.IndexToolStripMenuItem.Visible = False
        '
        'SearchToolStripMenuItem
        '
        Me.SearchToolStripMenuItem.Name = "SearchToolStripMenuItem"
        Me.SearchToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.SearchToolStripMenuItem.Text = "&Search"
        Me.SearchToolStripMenuItem.Visible = False
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(119, 6)
        Me.toolStripSeparator5.Visible = False
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Image = CType(resources.GetObject("AboutToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'SaveFileDialogMISAVAN
        '
        Me.SaveFileDialogMISAVAN.DefaultExt = "misavan"
        Me.SaveFileDialogMISAVAN.Filter = "MISAVAN|*.misavan|All files|*.*"
        Me.SaveFileDialogMISAVAN.Title = "Converted MISAVAN Output Filename"
        '
        'ListViewAlignments
        '
        Me.ListViewAlignments.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderAlignmentName, Me.ColumnHeaderFDOTSS2TargetName, Me.ColumnHeaderFDOTSS3TargetName})
        Me.ListViewAlignments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewAlignments.FullRowSelect = True
        Me.ListViewAlignments.GridLines = True
        Me.ListViewAlignments.HideSelection = False
        Me.ListViewAlignments.Location = New System.Drawing.Point(3, 3)
        Me.ListViewAlignments.Name = "ListViewAlignments"
        Me.ListViewAlignments.Size = New System.Drawing.Size(346, 329)
        Me.ListViewAlignments.TabIndex = 17
        Me.ListViewAlignments.UseCompatibleStateImageBehavior = False
        Me.ListViewAlignments.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderAlignmentName
        '
        Me.ColumnHeaderAlignmentName.Text = "Alignment Name"
        Me.ColumnHeaderAlignmentName.Width = 200
        '
        'ColumnHeaderFDOTSS2TargetName
        '
        Me.ColumnHeaderFDOTSS2TargetName.Text = "Original Styles"
        Me.ColumnHeaderFDOTSS2TargetName.Width = 300
        '
        'ColumnHeaderFDOTSS3TargetName
        '
        Me.ColumnHeaderFDOTSS3TargetName.Text = "New Styles"
        Me.ColumnHeaderFDOTSS3TargetName.Width = 300
        '
        'TabControlMISAVAN
        '
        Me.TabControlMISAVAN.Controls.Add(Me.TabPageChangeListMISAVAN)
        Me.TabControlMISAVAN.Controls.Add(Me.TabPageExceptionsMISAVAN)
        Me.TabControlMISAVAN.Controls.Add(Me.TabPageProcessingLogMISAVAN)
        Me.TabControlMISAVAN.Dock = System.Windows.Forms.DockStyle.Right
        Me.TabControlMISAVAN.Location = New System.Drawing.Point(616, 78)
        Me.TabControlMISAVAN.Name = "TabControlMISAVAN"
        Me.TabControlMISAVAN.SelectedIndex = 0
        Me.TabControlMISAVAN.Size = New System.Drawing.Size(360, 361)
        Me.TabControlMISAVAN.TabIndex = 13
        '
        'TabPageChangeListMISAVAN
        '
        Me.TabPageChangeListMISAVAN.Controls.Add(Me.ListViewAlignments)
        Me.TabPageChangeListMISAVAN.Location = New System.Drawing.Point(4, 22)
        Me.TabPageChangeListMISAVAN.Name = "TabPageChangeListMISAVAN"
        Me.TabPageChangeListMISAVAN.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageChangeListMISAVAN.Size = New System.Drawing.Size(352, 335)
        Me.TabPageChangeListMISAVAN.TabIndex = 0
        Me.TabPageChangeListMISAVAN.Text = "Change List"
        Me.TabPageChangeListMISAVAN.UseVisualStyleBackColor = True
        '
        'TabPageExceptionsMISAVAN
        '
        Me.TabPageExceptionsMISAVAN.Controls.Add(Me.ListViewMISAVANExceptions)
        Me.TabPageExceptionsMISAVAN.Controls.Add(Me.Panel6)
        Me.TabPageExceptionsMISAVAN.Location = New System.Drawing.Point(4, 22)
        Me.TabPageExceptionsMISAVAN.Name = "TabPageExceptionsMISAVAN"
        Me.TabPageExceptionsMISAVAN.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageExceptionsMISAVAN.Size = New System.Drawing.Size(352, 335)
        Me.TabPageExceptionsMISAVAN.TabIndex = 1
        Me.TabPageExceptionsMISAVAN.Text = "Exceptions"
        Me.TabPageExceptionsMISAVAN.UseVisualStyleBackColor = True
        '
        'ListViewMISAVANExceptions
        '
        Me.ListViewMISAVANExceptions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.ListViewMISAVANExceptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewMISAVANExceptions.FullRowSelect = True
        Me.ListViewMISAVANExceptions.GridLines = True
        Me.ListViewMISAVANExceptions.HideSelection = False
        Me.ListViewMISAVANExceptions.Location = New System.Drawing.Point(3, 3)
        Me.ListViewMISAVANExceptions.Name = "ListViewMISAVANExceptions"
        Me.ListViewMISAVANExceptions.Size = New System.Drawing.Size(346, 236)
        Me.ListViewMISAVANExceptions.TabIndex = 18
        Me.ListViewMISAVANExceptions.UseCompatibleStateImageBehavior = False
        Me.ListViewMISAVANExceptions.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Alignment Name"
        Me.ColumnHeader2.Width = 200
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Original Styles"
        Me.ColumnHeader5.Width = 300
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "New Styles"
        Me.ColumnHeader6.Width = 300
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.SystemColors.Control
        Me.Panel6.Controls.Add(Me.LabelAlignmentStyleExceptionNote)
        Me.Panel6.Controls.Add(Me.ComboBoxTargetNamesOriginalExceptions)
        Me.Panel6.Controls.Add(Me.ComboBoxTargetNamesConvertedExceptions)
        Me.Panel6.Controls.Add(Me.ButtonChangeAlignmentDataExceptions)
        Me.Panel6.Controls.Add(Me.Label12)
        Me.Panel6.Controls.Add(Me.Label13)
        Me.Panel6.Controls.Add(Me.Label14)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel6.Location = New System.Drawing.Point(3, 239)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(346, 93)
        Me.Panel6.TabIndex = 17
        '
        'LabelAlignmentStyleExceptionNote
        '
        Me.LabelAlignmentStyleExceptionNote.AutoSize = True
        Me.LabelAlignmentStyleExceptionNote.ForeColor = System.Drawing.Color.Red
        Me.LabelAlignmentStyleExceptionNote.Location = New System.Drawing.Point(374, 34)
        Me.LabelAlignmentStyleExceptionNote.Name = "LabelAlignmentStyleExceptionNote"
        Me.LabelAlignmentStyleExceptionNote.Size = New System.Drawing.Size(295, 13)
        Me.LabelAlignmentStyleExceptionNote.TabIndex = 12
        Me.LabelAlignmentStyleExceptionNote.Text = "*Data will import to the default level when a style is not found."
        Me.LabelAlignmentStyleExceptionNote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxTargetNamesOriginalExceptions
        '
        Me.ComboBoxTargetNamesOriginalExceptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTargetNamesOriginalExceptions.FormattingEnabled = True
        Me.ComboBoxTargetNamesOriginalExceptions.Location = New System.Drawing.Point(124, 30)
        Me.ComboBoxTargetNamesOriginalExceptions.Name = "ComboBoxTargetNamesOriginalExceptions"
        Me.ComboBoxTargetNamesOriginalExceptions.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxTargetNamesOriginalExceptions.Sorted = True
        Me.ComboBoxTargetNamesOriginalExceptions.TabIndex = 10
        '
        'ComboBoxTargetNamesConvertedExceptions
        '
        Me.ComboBoxTargetNamesConvertedExceptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTargetNamesConvertedExceptions.FormattingEnabled = True
        Me.ComboBoxTargetNamesConvertedExceptions.Location = New System.Drawing.Point(124, 60)
        Me.ComboBoxTargetNamesConvertedExceptions.Name = "ComboBoxTargetNamesConvertedExceptions"
        Me.ComboBoxTargetNamesConvertedExceptions.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxTargetNamesConvertedExceptions.Sorted = True
        Me.ComboBoxTargetNamesConvertedExceptions.TabIndex = 11
        '
        'ButtonChangeAlignmentDataExceptions
        '
        Me.ButtonChangeAlignmentDataExceptions.Location = New System.Drawing.Point(374, 59)
        Me.ButtonChangeAlignmentDataExceptions.Name = "ButtonChangeAlignmentDataExceptions"
        Me.ButtonChangeAlignmentDataExceptions.Size = New System.Drawing.Size(75, 23)
        Me.ButtonChangeAlignmentDataExceptions.TabIndex = 9
        Me.ButtonChangeAlignmentDataExceptions.Text = "Apply"
        Me.ToolTip1.SetToolTip(Me.ButtonChangeAlignmentDataExceptions, "Apply selected Style data.")
        Me.ButtonChangeAlignmentDataExceptions.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(186, 6)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(66, 13)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "Style Names"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(5, 34)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(107, 13)
        Me.Label13.TabIndex = 8
        Me.Label13.Text = "Lookup Original Data"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(5, 64)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(79, 13)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "Convert to This"
        '
        'TabPageProcessingLogMISAVAN
        '
        Me.TabPageProcessingLogMISAVAN.Controls.Add(Me.ListViewLogMISAVAN)
        Me.TabPageProcessingLogMISAVAN.Location = New System.Drawing.Point(4, 22)
        Me.TabPageProcessingLogMISAVAN.Name = "TabPageProcessingLogMISAVAN"
        Me.TabPageProcessingLogMISAVAN.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageProcessingLogMISAVAN.Size = New System.Drawing.Size(352, 335)
        Me.TabPageProcessingLogMISAVAN.TabIndex = 2
        Me.TabPageProcessingLogMISAVAN.Text = "Processing Log"
        Me.TabPageProcessingLogMISAVAN.UseVisualStyleBackColor = True
        '
        'ListViewLogMISAVAN
        '
        Me.ListViewLogMISAVAN.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderExceptionsMISAVAN})
        Me.ListViewLogMISAVAN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewLogMISAVAN.GridLines = True
        Me.ListViewLogMISAVAN.Location = New System.Drawing.Point(3, 3)
        Me.ListViewLogMISAVAN.Name = "ListViewLogMISAVAN"
        Me.ListViewLogMISAVAN.Size = New System.Drawing.Size(346, 329)
        Me.ListViewLogMISAVAN.TabIndex = 2
        Me.ListViewLogMISAVAN.UseCompatibleStateImageBehavior = False
        Me.ListViewLogMISAVAN.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderExceptionsMISAVAN
        '
        Me.ColumnHeaderExceptionsMISAVAN.Text = "Error Messages"
        Me.ColumnHeaderExceptionsMISAVAN.Width = 800
        '
        'ButtonAddtoLibraryFileList
        '
        Me.ButtonAddtoLibraryFileList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonAddtoLibraryFileList.Location = New System.Drawing.Point(440, 4)
        Me.ButtonAddtoLibraryFileList.Name = "ButtonAddtoLibraryFileList"
        Me.ButtonAddtoLibraryFileList.Size = New System.Drawing.Size(72, 23)
        Me.ButtonAddtoLibraryFileList.TabIndex = 0
        Me.ButtonAddtoLibraryFileList.Text = "Add File(s)"
        Me.ButtonAddtoLibraryFileList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.ButtonAddtoLibraryFileList, "Select and add an ITL files to the list at left.")
        Me.ButtonAddtoLibraryFileList.UseVisualStyleBackColor = True
        '
        'ButtonClearLibraryFileList
        '
        Me.ButtonClearLibraryFileList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonClearLibraryFileList.Location = New System.Drawing.Point(440, 31)
        Me.ButtonClearLibraryFileList.Name = "ButtonClearLibraryFileList"
        Me.ButtonClearLibraryFileList.Size = New System.Drawing.Size(72, 23)
        Me.ButtonClearLibraryFileList.TabIndex = 0
        Me.ButtonClearLibraryFileList.Text = "Clear File(s)"
        Me.ButtonClearLibraryFileList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.ButtonClearLibraryFileList, "Clear the ITL file selection list .")
        Me.ButtonClearLibraryFileList.UseVisualStyleBackColor = True
        '
        'ButtonSavePointsList
        '
        Me.ButtonSavePointsList.Location = New System.Drawing.Point(518, 31)
        Me.ButtonSavePointsList.Name = "ButtonSavePointsList"
        Me.ButtonSavePointsList.Size = New System.Drawing.Size(142, 23)
        Me.ButtonSavePointsList.TabIndex = 6
        Me.ButtonSavePointsList.Text = "Save to CSV "
        Me.ToolTip1.SetToolTip(Me.ButtonSavePointsList, "Save the listed point data to a Comma Separate Value (CSV) file.")
        Me.ButtonSavePointsList.UseVisualStyleBackColor = True
        '
        'ButtonProcessITLData
        '
        Me.ButtonProcessITLData.Location = New System.Drawing.Point(518, 4)
        Me.ButtonProcessITLData.Name = "ButtonProcessITLData"
        Me.ButtonProcessITLData.Size = New System.Drawing.Size(142, 23)
        Me.ButtonProcessITLData.TabIndex = 6
        Me.ButtonProcessITLData.Text = "Load Template Libraries"
        Me.ToolTip1.SetToolTip(Me.ButtonProcessITLData, "Load the selected ITL files and display point data.")
        Me.ButtonProcessITLData.UseVisualStyleBackColor = True
        '
        'SaveFileDialogExceptions
        '
        Me.SaveFileDialogExceptions.DefaultExt = "csv"
        Me.SaveFileDialogExceptions.FileName = "Exceptions_List"
        Me.SaveFileDialogExceptions.Filter = "CSV files|*.csv|All files|*.*"
        Me.SaveFileDialogExceptions.Title = "Save Exception Lists to CSV Format"
        '
        'TabControlCreateITLList
        '
        Me.TabControlCreateITLList.Controls.Add(Me.TabPageCreateITLList1)
        Me.TabControlCreateITLList.Controls.Add(Me.TabPageProcessingLogITL)
        Me.TabControlCreateITLList.Location = New System.Drawing.Point(431, 52)
        Me.TabControlCreateITLList.Name = "TabControlCreateITLList"
        Me.TabControlCreateITLList.SelectedIndex = 0
        Me.TabControlCreateITLList.Size = New System.Drawing.Size(183, 185)
        Me.TabControlCreateITLList.TabIndex = 14
        '
        'TabPageCreateITLList1
        '
        Me.TabPageCreateITLList1.Controls.Add(Me.TabControlLists)
        Me.TabPageCreateITLList1.Controls.Add(Me.Panel5)
        Me.TabPageCreateITLList1.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCreateITLList1.Name = "TabPageCreateITLList1"
        Me.TabPageCreateITLList1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCreateITLList1.Size = New System.Drawing.Size(175, 159)
        Me.TabPageCreateITLList1.TabIndex = 0
        Me.TabPageCreateITLList1.Text = "Create ITL List"
        Me.TabPageCreateITLList1.UseVisualStyleBackColor = True
        '
        'TabControlLists
        '
        Me.TabControlLists.Controls.Add(Me.TabPage1)
        Me.TabControlLists.Controls.Add(Me.TabPage2)
        Me.TabControlLists.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlLists.Location = New System.Drawing.Point(3, 62)
        Me.TabControlLists.Name = "TabControlLists"
        Me.TabControlLists.SelectedIndex = 0
        Me.TabControlLists.Size = New System.Drawing.Size(169, 94)
        Me.TabControlLists.TabIndex = 12
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ListViewPointNames)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(161, 68)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Points"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ListViewPointNames
        '
        Me.ListViewPointNames.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderPointNames})
        Me.ListViewPointNames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewPointNames.GridLines = True
        Me.ListViewPointNames.Location = New System.Drawing.Point(3, 3)
        Me.ListViewPointNames.Name = "ListViewPointNames"
        Me.ListViewPointNames.Size = New System.Drawing.Size(155, 62)
        Me.ListViewPointNames.TabIndex = 7
        Me.ListViewPointNames.UseCompatibleStateImageBehavior = False
        Me.ListViewPointNames.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderPointNames
        '
        Me.ColumnHeaderPointNames.Text = "Point Name"
        Me.ColumnHeaderPointNames.Width = 200
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ListViewComponentNames)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(161, 68)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Components"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ListViewComponentNames
        '
        Me.ListViewComponentNames.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderComponentNames})
        Me.ListViewComponentNames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewComponentNames.GridLines = True
        Me.ListViewComponentNames.Location = New System.Drawing.Point(3, 3)
        Me.ListViewComponentNames.Name = "ListViewComponentNames"
        Me.ListViewComponentNames.Size = New System.Drawing.Size(155, 62)
        Me.ListViewComponentNames.TabIndex = 8
        Me.ListViewComponentNames.UseCompatibleStateImageBehavior = False
        Me.ListViewComponentNames.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderComponentNames
        '
        Me.ColumnHeaderComponentNames.Text = "Component Name"
        Me.ColumnHeaderComponentNames.Width = 200
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.ListBoxLibraryFileList)
        Me.Panel5.Controls.Add(Me.ButtonAddtoLibraryFileList)
        Me.Panel5.Controls.Add(Me.ButtonClearLibraryFileList)
        Me.Panel5.Controls.Add(Me.ButtonSavePointsList)
        Me.Panel5.Controls.Add(Me.ButtonProcessITLData)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(3, 3)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(169, 59)
        Me.Panel5.TabIndex = 11
        '
        'ListBoxLibraryFileList
        '
        Me.ListBoxLibraryFileList.FormattingEnabled = True
        Me.ListBoxLibraryFileList.IntegralHeight = False
        Me.ListBoxLibraryFileList.Location = New System.Drawing.Point(3, 4)
        Me.ListBoxLibraryFileList.Name = "ListBoxLibraryFileList"
        Me.ListBoxLibraryFileList.Size = New System.Drawing.Size(431, 49)
        Me.ListBoxLibraryFileList.TabIndex = 8
        '
        'TabPageProcessingLogITL
        '
        Me.TabPageProcessingLogITL.Controls.Add(Me.ListViewLogITL)
        Me.TabPageProcessingLogITL.Location = New System.Drawing.Point(4, 22)
        Me.TabPageProcessingLogITL.Name = "TabPageProcessingLogITL"
        Me.TabPageProcessingLogITL.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageProcessingLogITL.Size = New System.Drawing.Size(175, 159)
        Me.TabPageProcessingLogITL.TabIndex = 1
        Me.TabPageProcessingLogITL.Text = "Processing Log"
        Me.TabPageProcessingLogITL.UseVisualStyleBackColor = True
        '
        'ListViewLogITL
        '
        Me.ListViewLogITL.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9})
        Me.ListViewLogITL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewLogITL.GridLines = True
        Me.ListViewLogITL.Location = New System.Drawing.Point(3, 3)
        Me.ListViewLogITL.Name = "ListViewLogITL"
        Me.ListViewLogITL.Size = New System.Drawing.Size(169, 153)
        Me.ListViewLogITL.TabIndex = 2
        Me.ListViewLogITL.UseCompatibleStateImageBehavior = False
        Me.ListViewLogITL.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Error Messsages"
        Me.ColumnHeader9.Width = 800
        '
        'formMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(976, 461)
        Me.Controls.Add(Me.TabControlCreateITLList)
        Me.Controls.Add(Me.TabControlIRDITL)
        Me.Controls.Add(Me.TabControlMISAVAN)
        Me.Controls.Add(Me.PanelInputOutput)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 500)
        Me.Name = "formMain"
        Me.Text = "PELTELIN MISAVAN/IRD/ITL Standards Converter"
        Me.PanelInputOutput.ResumeLayout(False)
        Me.PanelInputOutput.PerformLayout()
        Me.TabControlIRDITL.ResumeLayout(False)
        Me.TabPageChangeList.ResumeLayout(False)
        Me.TabPageExceptions.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.TabPageComponentExceptions.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.TabPageProcessingLogIRDITL.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControlMISAVAN.ResumeLayout(False)
        Me.TabPageChangeListMISAVAN.ResumeLayout(False)
        Me.TabPageExceptionsMISAVAN.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.TabPageProcessingLogMISAVAN.ResumeLayout(False)
        Me.TabControlCreateITLList.ResumeLayout(False)
        Me.TabPageCreateITLList1.ResumeLayout(False)
        Me.TabControlLists.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.TabPageProcessingLogITL.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
