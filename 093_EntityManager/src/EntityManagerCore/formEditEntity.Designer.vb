Namespace EntityManagerCore
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class formEditEntity
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ContextMenuStripAdhocsEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InsertToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGridViewAdhocs = New System.Windows.Forms.DataGridView()
        Me.ColumnAdhocName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnAdhocType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnAdhocLocked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnAdhocValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ComboBoxPayItems = New System.Windows.Forms.ComboBox()
        Me.ButtonAddToDatabase = New System.Windows.Forms.Button()
        Me.ComboBoxPayItemOptions = New System.Windows.Forms.ComboBox()
        Me.ComboBoxMethodType = New System.Windows.Forms.ComboBox()
        Me.BottomToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.TopToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.RightToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.LeftToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.ContentPanel = New System.Windows.Forms.ToolStripContentPanel()
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        Me.TabPageAttributes = New System.Windows.Forms.TabPage()
        Me.ButtonZoomTo = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ComboBoxAlignmentSelection = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBoxQuantityFactor = New System.Windows.Forms.TextBox()
        Me.TextBoxBlockLibrary = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxBlockScale = New System.Windows.Forms.TextBox()
        Me.TextBoxBlock = New System.Windows.Forms.TextBox()
        Me.TextBoxLayer = New System.Windows.Forms.TextBox()
        Me.TextBoxComputeMethod = New System.Windows.Forms.TextBox()
        Me.TextBoxDescription = New System.Windows.Forms.TextBox()
        Me.TextBoxItemID = New System.Windows.Forms.TextBox()
        Me.TabPageAdhocs = New System.Windows.Forms.TabPage()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ButtonApply = New System.Windows.Forms.Button()
        Me.ButtonSelectAlignment = New System.Windows.Forms.Button()
        Me.ContextMenuStripAdhocsEdit.SuspendLayout()
        CType(Me.DataGridViewAdhocs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlMain.SuspendLayout()
        Me.TabPageAttributes.SuspendLayout()
        Me.TabPageAdhocs.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStripAdhocsEdit
        '
        Me.ContextMenuStripAdhocsEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem})
        Me.ContextMenuStripAdhocsEdit.Name = "ContextMenuStripAdhocsEdit"
        Me.ContextMenuStripAdhocsEdit.Size = New System.Drawing.Size(108, 92)
        '
        'InsertToolStripMenuItem
        '
        Me.InsertToolStripMenuItem.Name = "InsertToolStripMenuItem"
        Me.InsertToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.InsertToolStripMenuItem.Text = "&Insert"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.DeleteToolStripMenuItem.Text = "&Delete"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.CopyToolStripMenuItem.Text = "&Copy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste"
        '
        'DataGridViewAdhocs
        '
        Me.DataGridViewAdhocs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewAdhocs.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnAdhocName, Me.ColumnAdhocType, Me.ColumnAdhocLocked, Me.ColumnAdhocValue})
        Me.DataGridViewAdhocs.ContextMenuStrip = Me.ContextMenuStripAdhocsEdit
        Me.DataGridViewAdhocs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewAdhocs.Location = New System.Drawing.Point(3, 3)
        Me.DataGridViewAdhocs.Name = "DataGridViewAdhocs"
        Me.DataGridViewAdhocs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewAdhocs.Size = New System.Drawing.Size(495, 213)
        Me.DataGridViewAdhocs.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.DataGridViewAdhocs, "Right-click for edit menu")
        '
        'ColumnAdhocName
        '
        Me.ColumnAdhocName.DataPropertyName = "Name"
        Me.ColumnAdhocName.HeaderText = "Name"
        Me.ColumnAdhocName.Name = "ColumnAdhocName"
        Me.ColumnAdhocName.Width = 75
        '
        'ColumnAdhocType
        '
        Me.ColumnAdhocType.DataPropertyName = "sType"
        Me.ColumnAdhocType.HeaderText = "Type"
        Me.ColumnAdhocType.Name = "ColumnAdhocType"
        Me.ColumnAdhocType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnAdhocType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'ColumnAdhocLocked
        '
        Me.ColumnAdhocLocked.DataPropertyName = "Locked"
        Me.ColumnAdhocLocked.FalseValue = "No"
        Me.ColumnAdhocLocked.HeaderText = "Locked"
        Me.ColumnAdhocLocked.Name = "ColumnAdhocLocked"
        Me.ColumnAdhocLocked.TrueValue = "Yes"
        Me.ColumnAdhocLocked.Width = 50
        '
        'ColumnAdhocValue
        '
        Me.ColumnAdhocValue.DataPropertyName = "Value"
        Me.ColumnAdhocValue.HeaderText = "Value"
        Me.ColumnAdhocValue.Name = "ColumnAdhocValue"
        Me.ColumnAdhocValue.Width = 200
        '
        'ComboBoxPayItems
        '
        Me.ComboBoxPayItems.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBoxPayItems.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ComboBoxPayItems.FormattingEnabled = True
        Me.ComboBoxPayItems.Location = New System.Drawing.Point(235, 13)
        Me.ComboBoxPayItems.MaxDropDownItems = 12
        Me.ComboBoxPayItems.Name = "ComboBoxPayItems"
        Me.ComboBoxPayItems.Size = New System.Drawing.Size(120, 21)
        Me.ComboBoxPayItems.TabIndex = 24
        Me.ToolTip1.SetToolTip(Me.ComboBoxPayItems, "Select or keyin pay item for lookup and append")
        '
        'ButtonAddToDatabase
        '
        Me.ButtonAddToDatabase.Enabled = False
        Me.ButtonAddToDatabase.Location = New System.Drawing.Point(324, 162)
        Me.ButtonAddToDatabase.Name = "ButtonAddToDatabase"
        Me.ButtonAddToDatabase.Size = New System.Drawing.Size(156, 23)
        Me.ButtonAddToDatabase.TabIndex = 25
        Me.ButtonAddToDatabase.Text = "Not Implemented - Add pay item to database"
        Me.ToolTip1.SetToolTip(Me.ButtonAddToDatabase, "Pay Item is not in database. Select Pay Item Category, then click Add...")
        Me.ButtonAddToDatabase.UseVisualStyleBackColor = True
        Me.ButtonAddToDatabase.Visible = False
        '
        'ComboBoxPayItemOptions
        '
        Me.ComboBoxPayItemOptions.DisplayMember = "1"
        Me.ComboBoxPayItemOptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPayItemOptions.DropDownWidth = 113
        Me.ComboBoxPayItemOptions.FormattingEnabled = True
        Me.ComboBoxPayItemOptions.Items.AddRange(New Object() {"Primary", "Normal", "Remove"})
        Me.ComboBoxPayItemOptions.Location = New System.Drawing.Point(360, 13)
        Me.ComboBoxPayItemOptions.Name = "ComboBoxPayItemOptions"
        Me.ComboBoxPayItemOptions.Size = New System.Drawing.Size(120, 21)
        Me.ComboBoxPayItemOptions.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.ComboBoxPayItemOptions, "Select Primary pay item to set object symbology and Remove to delete pay item fro" &
        "m object.")
        '
        'ComboBoxMethodType
        '
        Me.ComboBoxMethodType.DisplayMember = "1"
        Me.ComboBoxMethodType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMethodType.DropDownWidth = 113
        Me.ComboBoxMethodType.FormattingEnabled = True
        Me.ComboBoxMethodType.Items.AddRange(New Object() {"Standard Units", "Criteria", "Equation", "Adhoc Attributes"})
        Me.ComboBoxMethodType.Location = New System.Drawing.Point(405, 135)
        Me.ComboBoxMethodType.Name = "ComboBoxMethodType"
        Me.ComboBoxMethodType.Size = New System.Drawing.Size(75, 21)
        Me.ComboBoxMethodType.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.ComboBoxMethodType, "Sets the type of computation processing applicable for this entity.")
        Me.ComboBoxMethodType.Visible = False
        '
        'BottomToolStripPanel
        '
        Me.BottomToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.BottomToolStripPanel.Name = "BottomToolStripPanel"
        Me.BottomToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.BottomToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.BottomToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'TopToolStripPanel
        '
        Me.TopToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopToolStripPanel.Name = "TopToolStripPanel"
        Me.TopToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TopToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.TopToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'RightToolStripPanel
        '
        Me.RightToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.RightToolStripPanel.Name = "RightToolStripPanel"
        Me.RightToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.RightToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.RightToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'LeftToolStripPanel
        '
        Me.LeftToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.LeftToolStripPanel.Name = "LeftToolStripPanel"
        Me.LeftToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.LeftToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LeftToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'ContentPanel
        '
        Me.ContentPanel.AutoScroll = True
        Me.ContentPanel.Size = New System.Drawing.Size(484, 197)
        '
        'TabControlMain
        '
        Me.TabControlMain.Controls.Add(Me.TabPageAttributes)
        Me.TabControlMain.Controls.Add(Me.TabPageAdhocs)
        Me.TabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlMain.Location = New System.Drawing.Point(0, 0)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.SelectedIndex = 0
        Me.TabControlMain.Size = New System.Drawing.Size(509, 245)
        Me.TabControlMain.TabIndex = 2
        '
        'TabPageAttributes
        '
        Me.TabPageAttributes.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageAttributes.Controls.Add(Me.ButtonSelectAlignment)
        Me.TabPageAttributes.Controls.Add(Me.ButtonZoomTo)
        Me.TabPageAttributes.Controls.Add(Me.Label10)
        Me.TabPageAttributes.Controls.Add(Me.ComboBoxAlignmentSelection)
        Me.TabPageAttributes.Controls.Add(Me.Label11)
        Me.TabPageAttributes.Controls.Add(Me.Label9)
        Me.TabPageAttributes.Controls.Add(Me.Label8)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxQuantityFactor)
        Me.TabPageAttributes.Controls.Add(Me.ComboBoxMethodType)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxBlockLibrary)
        Me.TabPageAttributes.Controls.Add(Me.Label7)
        Me.TabPageAttributes.Controls.Add(Me.ComboBoxPayItemOptions)
        Me.TabPageAttributes.Controls.Add(Me.ButtonAddToDatabase)
        Me.TabPageAttributes.Controls.Add(Me.ComboBoxPayItems)
        Me.TabPageAttributes.Controls.Add(Me.Label6)
        Me.TabPageAttributes.Controls.Add(Me.Label5)
        Me.TabPageAttributes.Controls.Add(Me.Label4)
        Me.TabPageAttributes.Controls.Add(Me.Label3)
        Me.TabPageAttributes.Controls.Add(Me.Label2)
        Me.TabPageAttributes.Controls.Add(Me.Label1)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxBlockScale)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxBlock)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxLayer)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxComputeMethod)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxDescription)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxItemID)
        Me.TabPageAttributes.Cursor = System.Windows.Forms.Cursors.Default
        Me.TabPageAttributes.Location = New System.Drawing.Point(4, 22)
        Me.TabPageAttributes.Name = "TabPageAttributes"
        Me.TabPageAttributes.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAttributes.Size = New System.Drawing.Size(501, 219)
        Me.TabPageAttributes.TabIndex = 1
        Me.TabPageAttributes.Text = "Attributes"
        '
        'ButtonZoomTo
        '
        Me.ButtonZoomTo.Location = New System.Drawing.Point(324, 187)
        Me.ButtonZoomTo.Name = "ButtonZoomTo"
        Me.ButtonZoomTo.Size = New System.Drawing.Size(156, 23)
        Me.ButtonZoomTo.TabIndex = 4
        Me.ButtonZoomTo.Text = "Zoom To Pay Item Entity"
        Me.ButtonZoomTo.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 114)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 13)
        Me.Label10.TabIndex = 36
        Me.Label10.Text = "Alignment"
        '
        'ComboBoxAlignmentSelection
        '
        Me.ComboBoxAlignmentSelection.FormattingEnabled = True
        Me.ComboBoxAlignmentSelection.Location = New System.Drawing.Point(110, 111)
        Me.ComboBoxAlignmentSelection.Name = "ComboBoxAlignmentSelection"
        Me.ComboBoxAlignmentSelection.Size = New System.Drawing.Size(143, 21)
        Me.ComboBoxAlignmentSelection.TabIndex = 35
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(326, 140)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(68, 13)
        Me.Label11.TabIndex = 34
        Me.Label11.Text = "Not used ->>"
        Me.Label11.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(288, 114)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(196, 13)
        Me.Label9.TabIndex = 34
        Me.Label9.Text = "*QF value in Adhocs takes precedence."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(288, 90)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(106, 13)
        Me.Label8.TabIndex = 33
        Me.Label8.Text = "Quantity Factor (QF)*"
        '
        'TextBoxQuantityFactor
        '
        Me.TextBoxQuantityFactor.Location = New System.Drawing.Point(405, 88)
        Me.TextBoxQuantityFactor.Name = "TextBoxQuantityFactor"
        Me.TextBoxQuantityFactor.Size = New System.Drawing.Size(75, 20)
        Me.TextBoxQuantityFactor.TabIndex = 32
        '
        'TextBoxBlockLibrary
        '
        Me.TextBoxBlockLibrary.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxBlockLibrary.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TextBoxBlockLibrary.Location = New System.Drawing.Point(110, 188)
        Me.TextBoxBlockLibrary.Name = "TextBoxBlockLibrary"
        Me.TextBoxBlockLibrary.Size = New System.Drawing.Size(181, 20)
        Me.TextBoxBlockLibrary.TabIndex = 27
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 190)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(68, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Block Library"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 164)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 13)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Block Scale"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 139)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(34, 13)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "Block"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(33, 13)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Layer"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 13)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Compute Method"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Description"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Pay Item ID"
        '
        'TextBoxBlockScale
        '
        Me.TextBoxBlockScale.Location = New System.Drawing.Point(110, 162)
        Me.TextBoxBlockScale.Name = "TextBoxBlockScale"
        Me.TextBoxBlockScale.Size = New System.Drawing.Size(120, 20)
        Me.TextBoxBlockScale.TabIndex = 17
        '
        'TextBoxBlock
        '
        Me.TextBoxBlock.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxBlock.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TextBoxBlock.Location = New System.Drawing.Point(110, 137)
        Me.TextBoxBlock.Name = "TextBoxBlock"
        Me.TextBoxBlock.Size = New System.Drawing.Size(143, 20)
        Me.TextBoxBlock.TabIndex = 16
        '
        'TextBoxLayer
        '
        Me.TextBoxLayer.Location = New System.Drawing.Point(110, 87)
        Me.TextBoxLayer.Name = "TextBoxLayer"
        Me.TextBoxLayer.Size = New System.Drawing.Size(143, 20)
        Me.TextBoxLayer.TabIndex = 15
        '
        'TextBoxComputeMethod
        '
        Me.TextBoxComputeMethod.Location = New System.Drawing.Point(110, 62)
        Me.TextBoxComputeMethod.Name = "TextBoxComputeMethod"
        Me.TextBoxComputeMethod.Size = New System.Drawing.Size(370, 20)
        Me.TextBoxComputeMethod.TabIndex = 14
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.Location = New System.Drawing.Point(110, 37)
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.Size = New System.Drawing.Size(370, 20)
        Me.TextBoxDescription.TabIndex = 13
        '
        'TextBoxItemID
        '
        Me.TextBoxItemID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxItemID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TextBoxItemID.Location = New System.Drawing.Point(110, 13)
        Me.TextBoxItemID.Name = "TextBoxItemID"
        Me.TextBoxItemID.ReadOnly = True
        Me.TextBoxItemID.Size = New System.Drawing.Size(120, 20)
        Me.TextBoxItemID.TabIndex = 12
        '
        'TabPageAdhocs
        '
        Me.TabPageAdhocs.Controls.Add(Me.DataGridViewAdhocs)
        Me.TabPageAdhocs.Location = New System.Drawing.Point(4, 22)
        Me.TabPageAdhocs.Name = "TabPageAdhocs"
        Me.TabPageAdhocs.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAdhocs.Size = New System.Drawing.Size(501, 219)
        Me.TabPageAdhocs.TabIndex = 0
        Me.TabPageAdhocs.Text = "Adhocs"
        Me.TabPageAdhocs.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.Location = New System.Drawing.Point(409, 246)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(75, 22)
        Me.ButtonClose.TabIndex = 1
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 245)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StatusStrip1.Size = New System.Drawing.Size(509, 25)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(39, 20)
        Me.ToolStripStatusLabel1.Text = "Ready"
        '
        'ButtonApply
        '
        Me.ButtonApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonApply.Image = My.Resources.Resources.Save
        Me.ButtonApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonApply.Location = New System.Drawing.Point(328, 246)
        Me.ButtonApply.Name = "ButtonApply"
        Me.ButtonApply.Size = New System.Drawing.Size(75, 22)
        Me.ButtonApply.TabIndex = 0
        Me.ButtonApply.Text = "Apply"
        Me.ButtonApply.UseVisualStyleBackColor = True
        '
        'ButtonSelectAlignment
        '
        Me.ButtonSelectAlignment.Image = My.Resources.Resources.PickObject
        Me.ButtonSelectAlignment.Location = New System.Drawing.Point(255, 111)
        Me.ButtonSelectAlignment.Name = "ButtonSelectAlignment"
        Me.ButtonSelectAlignment.Size = New System.Drawing.Size(20, 20)
        Me.ButtonSelectAlignment.TabIndex = 37
        Me.ButtonSelectAlignment.UseVisualStyleBackColor = True
        '
        'formEditEntity
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(509, 270)
        Me.Controls.Add(Me.ButtonApply)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(525, 308)
        Me.Name = "formEditEntity"
        Me.ShowInTaskbar = False
        Me.Text = "Edit Entity Attributes/Adhocs"
        Me.TopMost = True
        Me.ContextMenuStripAdhocsEdit.ResumeLayout(False)
        CType(Me.DataGridViewAdhocs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlMain.ResumeLayout(False)
        Me.TabPageAttributes.ResumeLayout(False)
        Me.TabPageAttributes.PerformLayout()
        Me.TabPageAdhocs.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextMenuStripAdhocsEdit As ContextMenuStrip
    Friend WithEvents InsertToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents TabControlMain As TabControl
    Friend WithEvents TabPageAttributes As TabPage
    Friend WithEvents ComboBoxPayItems As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBoxBlockScale As TextBox
    Friend WithEvents TextBoxBlock As TextBox
    Friend WithEvents TextBoxLayer As TextBox
    Friend WithEvents TextBoxComputeMethod As TextBox
    Friend WithEvents TextBoxDescription As TextBox
    Friend WithEvents TextBoxItemID As TextBox
    Friend WithEvents TabPageAdhocs As TabPage
    Friend WithEvents DataGridViewAdhocs As DataGridView
    Friend WithEvents ColumnAdhocName As DataGridViewTextBoxColumn
    Friend WithEvents ColumnAdhocType As DataGridViewComboBoxColumn
    Friend WithEvents ColumnAdhocLocked As DataGridViewCheckBoxColumn
    Friend WithEvents ColumnAdhocValue As DataGridViewTextBoxColumn
    Friend WithEvents ButtonClose As Button
    Friend WithEvents ButtonApply As Button
    Friend WithEvents BottomToolStripPanel As ToolStripPanel
    Friend WithEvents TopToolStripPanel As ToolStripPanel
    Friend WithEvents RightToolStripPanel As ToolStripPanel
    Friend WithEvents LeftToolStripPanel As ToolStripPanel
    Friend WithEvents ContentPanel As ToolStripContentPanel
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents ButtonAddToDatabase As Button
    Friend WithEvents ComboBoxPayItemOptions As ComboBox
    Friend WithEvents TextBoxBlockLibrary As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents ComboBoxMethodType As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents TextBoxQuantityFactor As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents ComboBoxAlignmentSelection As ComboBox
    Friend WithEvents ButtonZoomTo As Button
    Friend WithEvents Label11 As Label
    Friend WithEvents ButtonSelectAlignment As Button
End Class
End Namespace
