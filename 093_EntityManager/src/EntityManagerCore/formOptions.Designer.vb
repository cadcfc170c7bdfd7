Namespace EntityManagerCore
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formOptions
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.CheckBoxShowLayerWarning = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowDrawingTools = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CheckBoxClearNonQuantifyingItems = New System.Windows.Forms.CheckBox()
        Me.CheckBoxClearEmptyTreeNodes = New System.Windows.Forms.CheckBox()
        Me.PropertyGridSettings = New System.Windows.Forms.PropertyGrid()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPageUserSettings = New System.Windows.Forms.TabPage()
        Me.CheckBoxShowObjectProperties = New System.Windows.Forms.CheckBox()
        Me.CheckBoxEnableDebug = New System.Windows.Forms.CheckBox()
        Me.CheckBoxHideListviewExpandedText = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowToolstripsTooltips = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSetViewsHorizontal = New System.Windows.Forms.CheckBox()
        Me.CheckBoxHidePayitemCategories = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoLabeling = New System.Windows.Forms.CheckBox()
        Me.TabPageCategorySelection = New System.Windows.Forms.TabPage()
        Me.TabControlSelectRetore = New System.Windows.Forms.TabControl()
        Me.TabPageSelect = New System.Windows.Forms.TabPage()
        Me.TreeViewCurrent = New System.Windows.Forms.TreeView()
        Me.LabelUncheckedCategories = New System.Windows.Forms.Label()
        Me.TabPageRestore = New System.Windows.Forms.TabPage()
        Me.ComboBoxRestoreFileList = New System.Windows.Forms.ComboBox()
        Me.CheckBoxRestorePrevious = New System.Windows.Forms.CheckBox()
        Me.TreeViewRestore = New System.Windows.Forms.TreeView()
        Me.TabPageApplicationSettings = New System.Windows.Forms.TabPage()
        Me.TabPageUnitDefinitions = New System.Windows.Forms.TabPage()
        Me.ListViewUnitDefinitions = New System.Windows.Forms.ListView()
        Me.ColumnHeaderUnitName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderUnitLabel = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderParameters = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderExpression = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderMeasurement = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderUnitType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl.SuspendLayout()
        Me.TabPageUserSettings.SuspendLayout()
        Me.TabPageCategorySelection.SuspendLayout()
        Me.TabControlSelectRetore.SuspendLayout()
        Me.TabPageSelect.SuspendLayout()
        Me.TabPageRestore.SuspendLayout()
        Me.TabPageApplicationSettings.SuspendLayout()
        Me.TabPageUnitDefinitions.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(720, 337)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Image = My.Resources.Resources.Save
        Me.ButtonOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOK.Location = New System.Drawing.Point(635, 337)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'CheckBoxShowLayerWarning
        '
        Me.CheckBoxShowLayerWarning.AutoSize = True
        Me.CheckBoxShowLayerWarning.Location = New System.Drawing.Point(8, 56)
        Me.CheckBoxShowLayerWarning.Name = "CheckBoxShowLayerWarning"
        Me.CheckBoxShowLayerWarning.Size = New System.Drawing.Size(178, 17)
        Me.CheckBoxShowLayerWarning.TabIndex = 8
        Me.CheckBoxShowLayerWarning.Text = "Show layer confirmation warning"
        Me.CheckBoxShowLayerWarning.UseVisualStyleBackColor = True
        '
        'CheckBoxShowDrawingTools
        '
        Me.CheckBoxShowDrawingTools.AutoSize = True
        Me.CheckBoxShowDrawingTools.Location = New System.Drawing.Point(8, 81)
        Me.CheckBoxShowDrawingTools.Name = "CheckBoxShowDrawingTools"
        Me.CheckBoxShowDrawingTools.Size = New System.Drawing.Size(156, 17)
        Me.CheckBoxShowDrawingTools.TabIndex = 9
        Me.CheckBoxShowDrawingTools.Text = "Show drawing tools tool bar"
        Me.CheckBoxShowDrawingTools.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        '
        'CheckBoxClearNonQuantifyingItems
        '
        Me.CheckBoxClearNonQuantifyingItems.AutoSize = True
        Me.CheckBoxClearNonQuantifyingItems.Location = New System.Drawing.Point(6, 62)
        Me.CheckBoxClearNonQuantifyingItems.Name = "CheckBoxClearNonQuantifyingItems"
        Me.CheckBoxClearNonQuantifyingItems.Size = New System.Drawing.Size(224, 17)
        Me.CheckBoxClearNonQuantifyingItems.TabIndex = 16
        Me.CheckBoxClearNonQuantifyingItems.Text = "Clear all non-quantity items from database."
        Me.ToolTip1.SetToolTip(Me.CheckBoxClearNonQuantifyingItems, "All items such as design items that do not have a computation method are removed.")
        Me.CheckBoxClearNonQuantifyingItems.UseVisualStyleBackColor = True
        '
        'CheckBoxClearEmptyTreeNodes
        '
        Me.CheckBoxClearEmptyTreeNodes.AutoSize = True
        Me.CheckBoxClearEmptyTreeNodes.Location = New System.Drawing.Point(6, 85)
        Me.CheckBoxClearEmptyTreeNodes.Name = "CheckBoxClearEmptyTreeNodes"
        Me.CheckBoxClearEmptyTreeNodes.Size = New System.Drawing.Size(206, 17)
        Me.CheckBoxClearEmptyTreeNodes.TabIndex = 16
        Me.CheckBoxClearEmptyTreeNodes.Text = "Clear empty categories from database."
        Me.ToolTip1.SetToolTip(Me.CheckBoxClearEmptyTreeNodes, "All category nodes that are empty and have empty sub-categories are removed.")
        Me.CheckBoxClearEmptyTreeNodes.UseVisualStyleBackColor = True
        '
        'PropertyGridSettings
        '
        Me.PropertyGridSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGridSettings.HelpVisible = False
        Me.PropertyGridSettings.Location = New System.Drawing.Point(3, 3)
        Me.PropertyGridSettings.Name = "PropertyGridSettings"
        Me.PropertyGridSettings.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.PropertyGridSettings.Size = New System.Drawing.Size(800, 299)
        Me.PropertyGridSettings.TabIndex = 13
        Me.PropertyGridSettings.ToolbarVisible = False
        '
        'TabControl
        '
        Me.TabControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl.Controls.Add(Me.TabPageUserSettings)
        Me.TabControl.Controls.Add(Me.TabPageCategorySelection)
        Me.TabControl.Controls.Add(Me.TabPageApplicationSettings)
        Me.TabControl.Controls.Add(Me.TabPageUnitDefinitions)
        Me.TabControl.Location = New System.Drawing.Point(0, 0)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(814, 331)
        Me.TabControl.TabIndex = 16
        '
        'TabPageUserSettings
        '
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxShowObjectProperties)
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxEnableDebug)
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxHideListviewExpandedText)
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxShowToolstripsTooltips)
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxSetViewsHorizontal)
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxHidePayitemCategories)
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxShowDrawingTools)
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxAutoLabeling)
        Me.TabPageUserSettings.Controls.Add(Me.CheckBoxShowLayerWarning)
        Me.TabPageUserSettings.Location = New System.Drawing.Point(4, 22)
        Me.TabPageUserSettings.Name = "TabPageUserSettings"
        Me.TabPageUserSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageUserSettings.Size = New System.Drawing.Size(806, 305)
        Me.TabPageUserSettings.TabIndex = 1
        Me.TabPageUserSettings.Text = "User Settings"
        Me.TabPageUserSettings.UseVisualStyleBackColor = True
        '
        'CheckBoxShowObjectProperties
        '
        Me.CheckBoxShowObjectProperties.AutoSize = True
        Me.CheckBoxShowObjectProperties.Location = New System.Drawing.Point(8, 131)
        Me.CheckBoxShowObjectProperties.Name = "CheckBoxShowObjectProperties"
        Me.CheckBoxShowObjectProperties.Size = New System.Drawing.Size(144, 17)
        Me.CheckBoxShowObjectProperties.TabIndex = 11
        Me.CheckBoxShowObjectProperties.Text = "Show XData Pop-up Info"
        Me.CheckBoxShowObjectProperties.UseVisualStyleBackColor = True
        '
        'CheckBoxEnableDebug
        '
        Me.CheckBoxEnableDebug.AutoSize = True
        Me.CheckBoxEnableDebug.Location = New System.Drawing.Point(3, 282)
        Me.CheckBoxEnableDebug.Name = "CheckBoxEnableDebug"
        Me.CheckBoxEnableDebug.Size = New System.Drawing.Size(94, 17)
        Me.CheckBoxEnableDebug.TabIndex = 14
        Me.CheckBoxEnableDebug.Text = "Enable Debug"
        Me.CheckBoxEnableDebug.UseVisualStyleBackColor = True
        '
        'CheckBoxHideListviewExpandedText
        '
        Me.CheckBoxHideListviewExpandedText.AutoSize = True
        Me.CheckBoxHideListviewExpandedText.Location = New System.Drawing.Point(8, 206)
        Me.CheckBoxHideListviewExpandedText.Name = "CheckBoxHideListviewExpandedText"
        Me.CheckBoxHideListviewExpandedText.Size = New System.Drawing.Size(331, 17)
        Me.CheckBoxHideListviewExpandedText.TabIndex = 14
        Me.CheckBoxHideListviewExpandedText.Text = "Hide lists' expanded text (next session)...Doesn't work not visible."
        Me.CheckBoxHideListviewExpandedText.UseVisualStyleBackColor = True
        Me.CheckBoxHideListviewExpandedText.Visible = False
        '
        'CheckBoxShowToolstripsTooltips
        '
        Me.CheckBoxShowToolstripsTooltips.AutoSize = True
        Me.CheckBoxShowToolstripsTooltips.Location = New System.Drawing.Point(8, 106)
        Me.CheckBoxShowToolstripsTooltips.Name = "CheckBoxShowToolstripsTooltips"
        Me.CheckBoxShowToolstripsTooltips.Size = New System.Drawing.Size(139, 17)
        Me.CheckBoxShowToolstripsTooltips.TabIndex = 10
        Me.CheckBoxShowToolstripsTooltips.Text = "Show tool strips tool tips"
        Me.CheckBoxShowToolstripsTooltips.UseVisualStyleBackColor = True
        '
        'CheckBoxSetViewsHorizontal
        '
        Me.CheckBoxSetViewsHorizontal.AutoSize = True
        Me.CheckBoxSetViewsHorizontal.Location = New System.Drawing.Point(8, 156)
        Me.CheckBoxSetViewsHorizontal.Name = "CheckBoxSetViewsHorizontal"
        Me.CheckBoxSetViewsHorizontal.Size = New System.Drawing.Size(134, 17)
        Me.CheckBoxSetViewsHorizontal.TabIndex = 12
        Me.CheckBoxSetViewsHorizontal.Text = "Show Views Horizontal"
        Me.CheckBoxSetViewsHorizontal.UseVisualStyleBackColor = True
        '
        'CheckBoxHidePayitemCategories
        '
        Me.CheckBoxHidePayitemCategories.AutoSize = True
        Me.CheckBoxHidePayitemCategories.Location = New System.Drawing.Point(8, 181)
        Me.CheckBoxHidePayitemCategories.Name = "CheckBoxHidePayitemCategories"
        Me.CheckBoxHidePayitemCategories.Size = New System.Drawing.Size(152, 17)
        Me.CheckBoxHidePayitemCategories.TabIndex = 13
        Me.CheckBoxHidePayitemCategories.Text = "Hide Tree View Categories"
        Me.CheckBoxHidePayitemCategories.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoLabeling
        '
        Me.CheckBoxAutoLabeling.AutoSize = True
        Me.CheckBoxAutoLabeling.Location = New System.Drawing.Point(8, 31)
        Me.CheckBoxAutoLabeling.Name = "CheckBoxAutoLabeling"
        Me.CheckBoxAutoLabeling.Size = New System.Drawing.Size(184, 17)
        Me.CheckBoxAutoLabeling.TabIndex = 8
        Me.CheckBoxAutoLabeling.Text = "Automatically label hatched areas"
        Me.CheckBoxAutoLabeling.UseVisualStyleBackColor = True
        '
        'TabPageCategorySelection
        '
        Me.TabPageCategorySelection.Controls.Add(Me.TabControlSelectRetore)
        Me.TabPageCategorySelection.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCategorySelection.Name = "TabPageCategorySelection"
        Me.TabPageCategorySelection.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCategorySelection.Size = New System.Drawing.Size(806, 305)
        Me.TabPageCategorySelection.TabIndex = 0
        Me.TabPageCategorySelection.Text = "Category Selection"
        Me.TabPageCategorySelection.UseVisualStyleBackColor = True
        '
        'TabControlSelectRetore
        '
        Me.TabControlSelectRetore.Controls.Add(Me.TabPageSelect)
        Me.TabControlSelectRetore.Controls.Add(Me.TabPageRestore)
        Me.TabControlSelectRetore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlSelectRetore.Location = New System.Drawing.Point(3, 3)
        Me.TabControlSelectRetore.Name = "TabControlSelectRetore"
        Me.TabControlSelectRetore.SelectedIndex = 0
        Me.TabControlSelectRetore.Size = New System.Drawing.Size(800, 299)
        Me.TabControlSelectRetore.TabIndex = 10
        '
        'TabPageSelect
        '
        Me.TabPageSelect.Controls.Add(Me.CheckBoxClearEmptyTreeNodes)
        Me.TabPageSelect.Controls.Add(Me.CheckBoxClearNonQuantifyingItems)
        Me.TabPageSelect.Controls.Add(Me.TreeViewCurrent)
        Me.TabPageSelect.Controls.Add(Me.LabelUncheckedCategories)
        Me.TabPageSelect.Location = New System.Drawing.Point(4, 22)
        Me.TabPageSelect.Name = "TabPageSelect"
        Me.TabPageSelect.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageSelect.Size = New System.Drawing.Size(792, 273)
        Me.TabPageSelect.TabIndex = 0
        Me.TabPageSelect.Text = "Select"
        Me.TabPageSelect.UseVisualStyleBackColor = True
        '
        'TreeViewCurrent
        '
        Me.TreeViewCurrent.CheckBoxes = True
        Me.TreeViewCurrent.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeViewCurrent.Location = New System.Drawing.Point(369, 3)
        Me.TreeViewCurrent.Name = "TreeViewCurrent"
        Me.TreeViewCurrent.Size = New System.Drawing.Size(420, 267)
        Me.TreeViewCurrent.TabIndex = 15
        '
        'LabelUncheckedCategories
        '
        Me.LabelUncheckedCategories.Location = New System.Drawing.Point(3, 3)
        Me.LabelUncheckedCategories.Name = "LabelUncheckedCategories"
        Me.LabelUncheckedCategories.Size = New System.Drawing.Size(360, 21)
        Me.LabelUncheckedCategories.TabIndex = 10
        Me.LabelUncheckedCategories.Text = "Uncheck categories in Tree View to remove unused pay items."
        Me.LabelUncheckedCategories.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPageRestore
        '
        Me.TabPageRestore.Controls.Add(Me.ComboBoxRestoreFileList)
        Me.TabPageRestore.Controls.Add(Me.CheckBoxRestorePrevious)
        Me.TabPageRestore.Controls.Add(Me.TreeViewRestore)
        Me.TabPageRestore.Location = New System.Drawing.Point(4, 22)
        Me.TabPageRestore.Name = "TabPageRestore"
        Me.TabPageRestore.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageRestore.Size = New System.Drawing.Size(792, 273)
        Me.TabPageRestore.TabIndex = 1
        Me.TabPageRestore.Text = "Restore"
        Me.TabPageRestore.UseVisualStyleBackColor = True
        '
        'ComboBoxRestoreFileList
        '
        Me.ComboBoxRestoreFileList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxRestoreFileList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxRestoreFileList.Enabled = False
        Me.ComboBoxRestoreFileList.FormattingEnabled = True
        Me.ComboBoxRestoreFileList.Location = New System.Drawing.Point(6, 26)
        Me.ComboBoxRestoreFileList.Name = "ComboBoxRestoreFileList"
        Me.ComboBoxRestoreFileList.Size = New System.Drawing.Size(322, 21)
        Me.ComboBoxRestoreFileList.TabIndex = 1
        '
        'CheckBoxRestorePrevious
        '
        Me.CheckBoxRestorePrevious.AutoSize = True
        Me.CheckBoxRestorePrevious.Location = New System.Drawing.Point(9, 6)
        Me.CheckBoxRestorePrevious.Name = "CheckBoxRestorePrevious"
        Me.CheckBoxRestorePrevious.Size = New System.Drawing.Size(294, 17)
        Me.CheckBoxRestorePrevious.TabIndex = 11
        Me.CheckBoxRestorePrevious.Text = "Select a file to restore previous categories and pay items."
        Me.CheckBoxRestorePrevious.UseVisualStyleBackColor = True
        '
        'TreeViewRestore
        '
        Me.TreeViewRestore.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeViewRestore.Enabled = False
        Me.TreeViewRestore.Location = New System.Drawing.Point(369, 3)
        Me.TreeViewRestore.Name = "TreeViewRestore"
        Me.TreeViewRestore.Size = New System.Drawing.Size(420, 267)
        Me.TreeViewRestore.TabIndex = 13
        '
        'TabPageApplicationSettings
        '
        Me.TabPageApplicationSettings.Controls.Add(Me.PropertyGridSettings)
        Me.TabPageApplicationSettings.Location = New System.Drawing.Point(4, 22)
        Me.TabPageApplicationSettings.Name = "TabPageApplicationSettings"
        Me.TabPageApplicationSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageApplicationSettings.Size = New System.Drawing.Size(806, 305)
        Me.TabPageApplicationSettings.TabIndex = 2
        Me.TabPageApplicationSettings.Text = "Application Settings"
        Me.TabPageApplicationSettings.UseVisualStyleBackColor = True
        '
        'TabPageUnitDefinitions
        '
        Me.TabPageUnitDefinitions.Controls.Add(Me.ListViewUnitDefinitions)
        Me.TabPageUnitDefinitions.Location = New System.Drawing.Point(4, 22)
        Me.TabPageUnitDefinitions.Name = "TabPageUnitDefinitions"
        Me.TabPageUnitDefinitions.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageUnitDefinitions.Size = New System.Drawing.Size(806, 305)
        Me.TabPageUnitDefinitions.TabIndex = 3
        Me.TabPageUnitDefinitions.Text = "Unit Definitions"
        Me.TabPageUnitDefinitions.UseVisualStyleBackColor = True
        '
        'ListViewUnitDefinitions
        '
        Me.ListViewUnitDefinitions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderUnitName, Me.ColumnHeaderUnitLabel, Me.ColumnHeaderParameters, Me.ColumnHeaderDescription, Me.ColumnHeaderExpression, Me.ColumnHeaderMeasurement, Me.ColumnHeaderUnitType})
        Me.ListViewUnitDefinitions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewUnitDefinitions.FullRowSelect = True
        Me.ListViewUnitDefinitions.GridLines = True
        Me.ListViewUnitDefinitions.Location = New System.Drawing.Point(3, 3)
        Me.ListViewUnitDefinitions.Name = "ListViewUnitDefinitions"
        Me.ListViewUnitDefinitions.Size = New System.Drawing.Size(800, 299)
        Me.ListViewUnitDefinitions.TabIndex = 1
        Me.ListViewUnitDefinitions.UseCompatibleStateImageBehavior = False
        Me.ListViewUnitDefinitions.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderUnitName
        '
        Me.ColumnHeaderUnitName.Text = "Name"
        Me.ColumnHeaderUnitName.Width = 45
        '
        'ColumnHeaderUnitLabel
        '
        Me.ColumnHeaderUnitLabel.Text = "Label"
        Me.ColumnHeaderUnitLabel.Width = 45
        '
        'ColumnHeaderParameters
        '
        Me.ColumnHeaderParameters.Text = "Parameters"
        Me.ColumnHeaderParameters.Width = 75
        '
        'ColumnHeaderDescription
        '
        Me.ColumnHeaderDescription.Text = "Description"
        Me.ColumnHeaderDescription.Width = 260
        '
        'ColumnHeaderExpression
        '
        Me.ColumnHeaderExpression.Text = "Expression"
        Me.ColumnHeaderExpression.Width = 257
        '
        'ColumnHeaderMeasurement
        '
        Me.ColumnHeaderMeasurement.Text = "Unit"
        Me.ColumnHeaderMeasurement.Width = 55
        '
        'ColumnHeaderUnitType
        '
        Me.ColumnHeaderUnitType.Text = "Type"
        Me.ColumnHeaderUnitType.Width = 55
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 342)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(237, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "*Changes here are reflected in User Settings tab."
        Me.Label1.Visible = False
        '
        'formOptions
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(814, 361)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.ButtonOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(830, 400)
        Me.Name = "formOptions"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Application Options"
        Me.TabControl.ResumeLayout(False)
        Me.TabPageUserSettings.ResumeLayout(False)
        Me.TabPageUserSettings.PerformLayout()
        Me.TabPageCategorySelection.ResumeLayout(False)
        Me.TabControlSelectRetore.ResumeLayout(False)
        Me.TabPageSelect.ResumeLayout(False)
        Me.TabPageSelect.PerformLayout()
        Me.TabPageRestore.ResumeLayout(False)
        Me.TabPageRestore.PerformLayout()
        Me.TabPageApplicationSettings.ResumeLayout(False)
        Me.TabPageUnitDefinitions.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents CheckBoxShowLayerWarning As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowDrawingTools As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPageCategorySelection As System.Windows.Forms.TabPage
    Friend WithEvents TabPageUserSettings As System.Windows.Forms.TabPage
    Friend WithEvents TabPageApplicationSettings As System.Windows.Forms.TabPage
    Friend WithEvents PropertyGridSettings As System.Windows.Forms.PropertyGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxHidePayitemCategories As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxSetViewsHorizontal As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowToolstripsTooltips As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxHideListviewExpandedText As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBoxRestoreFileList As System.Windows.Forms.ComboBox
    Friend WithEvents LabelUncheckedCategories As System.Windows.Forms.Label
    Friend WithEvents CheckBoxRestorePrevious As System.Windows.Forms.CheckBox
    Friend WithEvents TabPageUnitDefinitions As System.Windows.Forms.TabPage
    Friend WithEvents ListViewUnitDefinitions As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderUnitName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderUnitLabel As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderParameters As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderExpression As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderMeasurement As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderUnitType As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabControlSelectRetore As System.Windows.Forms.TabControl
    Friend WithEvents TabPageSelect As System.Windows.Forms.TabPage
    Friend WithEvents TreeViewCurrent As System.Windows.Forms.TreeView
    Friend WithEvents TabPageRestore As System.Windows.Forms.TabPage
    Friend WithEvents TreeViewRestore As System.Windows.Forms.TreeView
    Friend WithEvents CheckBoxShowObjectProperties As CheckBox
    Friend WithEvents CheckBoxAutoLabeling As CheckBox
    Friend WithEvents CheckBoxEnableDebug As CheckBox
    Friend WithEvents CheckBoxClearNonQuantifyingItems As CheckBox
    Friend WithEvents CheckBoxClearEmptyTreeNodes As CheckBox
End Class
End Namespace
