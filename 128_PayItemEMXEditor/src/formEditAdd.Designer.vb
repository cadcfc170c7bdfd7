<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formEditAdd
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBoxBlockScale = New System.Windows.Forms.ComboBox()
        Me.ComboBoxLayer = New System.Windows.Forms.ComboBox()
        Me.ComboBoxBlockLibrary = New System.Windows.Forms.ComboBox()
        Me.ComboBoxBlock = New System.Windows.Forms.ComboBox()
        Me.TextBoxDescription = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ComboBoxComputeMethod = New System.Windows.Forms.ComboBox()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.TextBoxPayItemID = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageRequired = New System.Windows.Forms.TabPage()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TextBoxQuantityFactor = New System.Windows.Forms.TextBox()
        Me.CheckBoxAddPayItem = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TabPageGraphical = New System.Windows.Forms.TabPage()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DataGridViewAdhocs = New System.Windows.Forms.DataGridView()
        Me.ColumnAdhocName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnAdhocType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnAdhocLocked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnAdhocValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ContextMenuStripAdhocsEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InsertToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.ButtonApply = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TabControl1.SuspendLayout()
        Me.TabPageRequired.SuspendLayout()
        Me.TabPageGraphical.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DataGridViewAdhocs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripAdhocsEdit.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 55)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Pay Item ID"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 144)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Block Scale"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 113)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Block Library"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 82)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Block"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Layer"
        '
        'ComboBoxBlockScale
        '
        Me.ComboBoxBlockScale.FormattingEnabled = True
        Me.ComboBoxBlockScale.Location = New System.Drawing.Point(111, 140)
        Me.ComboBoxBlockScale.Name = "ComboBoxBlockScale"
        Me.ComboBoxBlockScale.Size = New System.Drawing.Size(189, 21)
        Me.ComboBoxBlockScale.TabIndex = 8
        '
        'ComboBoxLayer
        '
        Me.ComboBoxLayer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBoxLayer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ComboBoxLayer.FormattingEnabled = True
        Me.ComboBoxLayer.Location = New System.Drawing.Point(111, 47)
        Me.ComboBoxLayer.Name = "ComboBoxLayer"
        Me.ComboBoxLayer.Size = New System.Drawing.Size(189, 21)
        Me.ComboBoxLayer.TabIndex = 5
        '
        'ComboBoxBlockLibrary
        '
        Me.ComboBoxBlockLibrary.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBoxBlockLibrary.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ComboBoxBlockLibrary.FormattingEnabled = True
        Me.ComboBoxBlockLibrary.Location = New System.Drawing.Point(111, 109)
        Me.ComboBoxBlockLibrary.Name = "ComboBoxBlockLibrary"
        Me.ComboBoxBlockLibrary.Size = New System.Drawing.Size(189, 21)
        Me.ComboBoxBlockLibrary.TabIndex = 7
        '
        'ComboBoxBlock
        '
        Me.ComboBoxBlock.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBoxBlock.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ComboBoxBlock.FormattingEnabled = True
        Me.ComboBoxBlock.Location = New System.Drawing.Point(111, 78)
        Me.ComboBoxBlock.Name = "ComboBoxBlock"
        Me.ComboBoxBlock.Size = New System.Drawing.Size(189, 21)
        Me.ComboBoxBlock.TabIndex = 6
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxDescription.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TextBoxDescription.Location = New System.Drawing.Point(111, 118)
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.Size = New System.Drawing.Size(355, 20)
        Me.TextBoxDescription.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.TextBoxDescription, "Description for pay item")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 121)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Description"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 88)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Compute Method"
        '
        'ComboBoxComputeMethod
        '
        Me.ComboBoxComputeMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxComputeMethod.FormattingEnabled = True
        Me.ComboBoxComputeMethod.Location = New System.Drawing.Point(111, 84)
        Me.ComboBoxComputeMethod.Name = "ComboBoxComputeMethod"
        Me.ComboBoxComputeMethod.Size = New System.Drawing.Size(355, 21)
        Me.ComboBoxComputeMethod.TabIndex = 3
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(401, 14)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 10
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'TextBoxPayItemID
        '
        Me.TextBoxPayItemID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxPayItemID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TextBoxPayItemID.Location = New System.Drawing.Point(111, 51)
        Me.TextBoxPayItemID.Name = "TextBoxPayItemID"
        Me.TextBoxPayItemID.Size = New System.Drawing.Size(189, 20)
        Me.TextBoxPayItemID.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TextBoxPayItemID, "Valid SYVOTIX pay item number ")
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageRequired)
        Me.TabControl1.Controls.Add(Me.TabPageGraphical)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(486, 230)
        Me.TabControl1.TabIndex = 6
        '
        'TabPageRequired
        '
        Me.TabPageRequired.Controls.Add(Me.Label10)
        Me.TabPageRequired.Controls.Add(Me.Label11)
        Me.TabPageRequired.Controls.Add(Me.TextBoxQuantityFactor)
        Me.TabPageRequired.Controls.Add(Me.CheckBoxAddPayItem)
        Me.TabPageRequired.Controls.Add(Me.Label9)
        Me.TabPageRequired.Controls.Add(Me.ComboBoxComputeMethod)
        Me.TabPageRequired.Controls.Add(Me.Label4)
        Me.TabPageRequired.Controls.Add(Me.TextBoxDescription)
        Me.TabPageRequired.Controls.Add(Me.TextBoxPayItemID)
        Me.TabPageRequired.Controls.Add(Me.Label5)
        Me.TabPageRequired.Controls.Add(Me.Label6)
        Me.TabPageRequired.Location = New System.Drawing.Point(4, 22)
        Me.TabPageRequired.Name = "TabPageRequired"
        Me.TabPageRequired.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageRequired.Size = New System.Drawing.Size(478, 204)
        Me.TabPageRequired.TabIndex = 0
        Me.TabPageRequired.Text = "Required Data"
        Me.TabPageRequired.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.Red
        Me.Label10.Location = New System.Drawing.Point(174, 154)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(256, 13)
        Me.Label10.TabIndex = 38
        Me.Label10.Text = "* Warning: QF variable in Adhocs takes precedence."
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(16, 154)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(79, 13)
        Me.Label11.TabIndex = 37
        Me.Label11.Text = "Quantity Factor"
        '
        'TextBoxQuantityFactor
        '
        Me.TextBoxQuantityFactor.Location = New System.Drawing.Point(111, 151)
        Me.TextBoxQuantityFactor.Name = "TextBoxQuantityFactor"
        Me.TextBoxQuantityFactor.Size = New System.Drawing.Size(57, 20)
        Me.TextBoxQuantityFactor.TabIndex = 36
        Me.TextBoxQuantityFactor.Text = "1.00000"
        Me.ToolTip1.SetToolTip(Me.TextBoxQuantityFactor, "Quantity multiplier factor for each item found.")
        '
        'CheckBoxAddPayItem
        '
        Me.CheckBoxAddPayItem.AutoSize = True
        Me.CheckBoxAddPayItem.Location = New System.Drawing.Point(316, 53)
        Me.CheckBoxAddPayItem.Name = "CheckBoxAddPayItem"
        Me.CheckBoxAddPayItem.Size = New System.Drawing.Size(89, 17)
        Me.CheckBoxAddPayItem.TabIndex = 2
        Me.CheckBoxAddPayItem.Text = "Add Pay Item"
        Me.CheckBoxAddPayItem.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(16, 19)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(208, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Minimum Data Required to Run Quantities."
        '
        'TabPageGraphical
        '
        Me.TabPageGraphical.Controls.Add(Me.Label7)
        Me.TabPageGraphical.Controls.Add(Me.Label8)
        Me.TabPageGraphical.Controls.Add(Me.Label3)
        Me.TabPageGraphical.Controls.Add(Me.Label1)
        Me.TabPageGraphical.Controls.Add(Me.Label2)
        Me.TabPageGraphical.Controls.Add(Me.ComboBoxBlock)
        Me.TabPageGraphical.Controls.Add(Me.ComboBoxBlockLibrary)
        Me.TabPageGraphical.Controls.Add(Me.ComboBoxBlockScale)
        Me.TabPageGraphical.Controls.Add(Me.ComboBoxLayer)
        Me.TabPageGraphical.Location = New System.Drawing.Point(4, 22)
        Me.TabPageGraphical.Name = "TabPageGraphical"
        Me.TabPageGraphical.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageGraphical.Size = New System.Drawing.Size(480, 207)
        Me.TabPageGraphical.TabIndex = 1
        Me.TabPageGraphical.Text = "Graphical Data"
        Me.TabPageGraphical.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 19)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(339, 13)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Data Required for Entity Manager to Place Entities with Pay Item Data."
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DataGridViewAdhocs)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(480, 207)
        Me.TabPage1.TabIndex = 2
        Me.TabPage1.Text = "Adhoc Data"
        Me.TabPage1.UseVisualStyleBackColor = True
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
        Me.DataGridViewAdhocs.Size = New System.Drawing.Size(474, 201)
        Me.DataGridViewAdhocs.TabIndex = 1
        '
        'ColumnAdhocName
        '
        Me.ColumnAdhocName.DataPropertyName = "Name"
        Me.ColumnAdhocName.FillWeight = 203.0457!
        Me.ColumnAdhocName.HeaderText = "Name"
        Me.ColumnAdhocName.Name = "ColumnAdhocName"
        Me.ColumnAdhocName.Width = 75
        '
        'ColumnAdhocType
        '
        Me.ColumnAdhocType.DataPropertyName = "sType"
        Me.ColumnAdhocType.FillWeight = 54.22497!
        Me.ColumnAdhocType.HeaderText = "Type"
        Me.ColumnAdhocType.Name = "ColumnAdhocType"
        Me.ColumnAdhocType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnAdhocType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'ColumnAdhocLocked
        '
        Me.ColumnAdhocLocked.DataPropertyName = "Locked"
        Me.ColumnAdhocLocked.FalseValue = "No"
        Me.ColumnAdhocLocked.FillWeight = 21.41919!
        Me.ColumnAdhocLocked.HeaderText = "Locked"
        Me.ColumnAdhocLocked.Name = "ColumnAdhocLocked"
        Me.ColumnAdhocLocked.TrueValue = "Yes"
        Me.ColumnAdhocLocked.Width = 50
        '
        'ColumnAdhocValue
        '
        Me.ColumnAdhocValue.DataPropertyName = "Value"
        Me.ColumnAdhocValue.FillWeight = 121.3102!
        Me.ColumnAdhocValue.HeaderText = "Value"
        Me.ColumnAdhocValue.Name = "ColumnAdhocValue"
        Me.ColumnAdhocValue.Width = 200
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
        'LabelStatus
        '
        Me.LabelStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelStatus.Location = New System.Drawing.Point(3, 16)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(307, 18)
        Me.LabelStatus.TabIndex = 11
        Me.LabelStatus.Text = "Ready"
        Me.LabelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonApply
        '
        Me.ButtonApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonApply.Location = New System.Drawing.Point(320, 14)
        Me.ButtonApply.Name = "ButtonApply"
        Me.ButtonApply.Size = New System.Drawing.Size(75, 23)
        Me.ButtonApply.TabIndex = 9
        Me.ButtonApply.Text = "OK"
        Me.ButtonApply.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LabelStatus)
        Me.Panel1.Controls.Add(Me.ButtonApply)
        Me.Panel1.Controls.Add(Me.ButtonCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 230)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(486, 48)
        Me.Panel1.TabIndex = 18
        '
        'formEditAdd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(486, 278)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.MinimumSize = New System.Drawing.Size(502, 294)
        Me.Name = "formEditAdd"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Pay Item Edit / Add [EMX]"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageRequired.ResumeLayout(False)
        Me.TabPageRequired.PerformLayout()
        Me.TabPageGraphical.ResumeLayout(False)
        Me.TabPageGraphical.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DataGridViewAdhocs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripAdhocsEdit.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxLayer As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxBlockLibrary As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxBlock As System.Windows.Forms.ComboBox
    Friend WithEvents TextBoxDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxComputeMethod As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxBlockScale As System.Windows.Forms.ComboBox
    Friend WithEvents TextBoxPayItemID As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageRequired As System.Windows.Forms.TabPage
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TabPageGraphical As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAddPayItem As System.Windows.Forms.CheckBox
    Friend WithEvents LabelStatus As System.Windows.Forms.Label
    Friend WithEvents ButtonApply As System.Windows.Forms.Button
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridViewAdhocs As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnAdhocName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnAdhocType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColumnAdhocLocked As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColumnAdhocValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ContextMenuStripAdhocsEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents InsertToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TextBoxQuantityFactor As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
