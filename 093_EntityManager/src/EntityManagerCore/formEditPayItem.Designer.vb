Namespace EntityManagerCore
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formEditPayItem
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
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        Me.TabPageAttributes = New System.Windows.Forms.TabPage()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LabelListedinBOEDatabaseasValid = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBoxQuantityFactor = New System.Windows.Forms.TextBox()
        Me.ComboBoxMethodType = New System.Windows.Forms.ComboBox()
        Me.TextBoxBlockLibrary = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PictureBoxBlockIcon = New System.Windows.Forms.PictureBox()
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
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TabControlMain.SuspendLayout()
        Me.TabPageAttributes.SuspendLayout()
        CType(Me.PictureBoxBlockIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageAdhocs.SuspendLayout()
        CType(Me.DataGridViewAdhocs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripAdhocsEdit.SuspendLayout()
        Me.SuspendLayout()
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
        Me.TabControlMain.TabIndex = 3
        '
        'TabPageAttributes
        '
        Me.TabPageAttributes.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageAttributes.Controls.Add(Me.Label9)
        Me.TabPageAttributes.Controls.Add(Me.LabelListedinBOEDatabaseasValid)
        Me.TabPageAttributes.Controls.Add(Me.Label8)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxQuantityFactor)
        Me.TabPageAttributes.Controls.Add(Me.ComboBoxMethodType)
        Me.TabPageAttributes.Controls.Add(Me.TextBoxBlockLibrary)
        Me.TabPageAttributes.Controls.Add(Me.Label7)
        Me.TabPageAttributes.Controls.Add(Me.PictureBoxBlockIcon)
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
        Me.TabPageAttributes.Location = New System.Drawing.Point(4, 22)
        Me.TabPageAttributes.Name = "TabPageAttributes"
        Me.TabPageAttributes.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAttributes.Size = New System.Drawing.Size(501, 219)
        Me.TabPageAttributes.TabIndex = 1
        Me.TabPageAttributes.Text = "Attributes"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Red
        Me.Label9.Location = New System.Drawing.Point(236, 190)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(192, 13)
        Me.Label9.TabIndex = 38
        Me.Label9.Text = "QF value in Adhocs takes precedence."
        '
        'LabelListedinBOEDatabaseasValid
        '
        Me.LabelListedinBOEDatabaseasValid.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelListedinBOEDatabaseasValid.AutoSize = True
        Me.LabelListedinBOEDatabaseasValid.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelListedinBOEDatabaseasValid.Location = New System.Drawing.Point(236, 14)
        Me.LabelListedinBOEDatabaseasValid.Name = "LabelListedinBOEDatabaseasValid"
        Me.LabelListedinBOEDatabaseasValid.Size = New System.Drawing.Size(274, 13)
        Me.LabelListedinBOEDatabaseasValid.TabIndex = 37
        Me.LabelListedinBOEDatabaseasValid.Text = "Label not implemented. Listed in BOE Database as valid."
        Me.LabelListedinBOEDatabaseasValid.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 190)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 13)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "Quantity Factor"
        '
        'TextBoxQuantityFactor
        '
        Me.TextBoxQuantityFactor.Location = New System.Drawing.Point(110, 188)
        Me.TextBoxQuantityFactor.Name = "TextBoxQuantityFactor"
        Me.TextBoxQuantityFactor.Size = New System.Drawing.Size(120, 20)
        Me.TextBoxQuantityFactor.TabIndex = 30
        '
        'ComboBoxMethodType
        '
        Me.ComboBoxMethodType.DisplayMember = "1"
        Me.ComboBoxMethodType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMethodType.DropDownWidth = 113
        Me.ComboBoxMethodType.FormattingEnabled = True
        Me.ComboBoxMethodType.Items.AddRange(New Object() {"Standard Units", "Criteria", "Equation", "Adhoc Attributes"})
        Me.ComboBoxMethodType.Location = New System.Drawing.Point(459, 192)
        Me.ComboBoxMethodType.Name = "ComboBoxMethodType"
        Me.ComboBoxMethodType.Size = New System.Drawing.Size(21, 21)
        Me.ComboBoxMethodType.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.ComboBoxMethodType, "Sets the type of computation processing applicable for this pay item.")
        Me.ComboBoxMethodType.Visible = False
        '
        'TextBoxBlockLibrary
        '
        Me.TextBoxBlockLibrary.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxBlockLibrary.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TextBoxBlockLibrary.Location = New System.Drawing.Point(110, 162)
        Me.TextBoxBlockLibrary.Name = "TextBoxBlockLibrary"
        Me.TextBoxBlockLibrary.Size = New System.Drawing.Size(181, 20)
        Me.TextBoxBlockLibrary.TabIndex = 14
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 164)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(68, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Block Library"
        '
        'PictureBoxBlockIcon
        '
        Me.PictureBoxBlockIcon.Location = New System.Drawing.Point(384, 86)
        Me.PictureBoxBlockIcon.Name = "PictureBoxBlockIcon"
        Me.PictureBoxBlockIcon.Size = New System.Drawing.Size(96, 96)
        Me.PictureBoxBlockIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxBlockIcon.TabIndex = 12
        Me.PictureBoxBlockIcon.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 139)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Block Scale"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(34, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Block"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(33, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Layer"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Compute Method"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Description"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Pay Item ID"
        '
        'TextBoxBlockScale
        '
        Me.TextBoxBlockScale.Location = New System.Drawing.Point(110, 137)
        Me.TextBoxBlockScale.Name = "TextBoxBlockScale"
        Me.TextBoxBlockScale.Size = New System.Drawing.Size(120, 20)
        Me.TextBoxBlockScale.TabIndex = 5
        '
        'TextBoxBlock
        '
        Me.TextBoxBlock.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxBlock.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TextBoxBlock.Location = New System.Drawing.Point(110, 112)
        Me.TextBoxBlock.Name = "TextBoxBlock"
        Me.TextBoxBlock.Size = New System.Drawing.Size(143, 20)
        Me.TextBoxBlock.TabIndex = 4
        '
        'TextBoxLayer
        '
        Me.TextBoxLayer.Location = New System.Drawing.Point(110, 87)
        Me.TextBoxLayer.Name = "TextBoxLayer"
        Me.TextBoxLayer.Size = New System.Drawing.Size(143, 20)
        Me.TextBoxLayer.TabIndex = 3
        '
        'TextBoxComputeMethod
        '
        Me.TextBoxComputeMethod.Location = New System.Drawing.Point(110, 62)
        Me.TextBoxComputeMethod.Name = "TextBoxComputeMethod"
        Me.TextBoxComputeMethod.Size = New System.Drawing.Size(370, 20)
        Me.TextBoxComputeMethod.TabIndex = 2
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.Location = New System.Drawing.Point(110, 37)
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.Size = New System.Drawing.Size(370, 20)
        Me.TextBoxDescription.TabIndex = 1
        '
        'TextBoxItemID
        '
        Me.TextBoxItemID.Location = New System.Drawing.Point(110, 12)
        Me.TextBoxItemID.Name = "TextBoxItemID"
        Me.TextBoxItemID.Size = New System.Drawing.Size(120, 20)
        Me.TextBoxItemID.TabIndex = 0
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
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(409, 246)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 22)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Image = My.Resources.Resources.Save
        Me.ButtonOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOK.Location = New System.Drawing.Point(328, 246)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 22)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 245)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StatusStrip1.Size = New System.Drawing.Size(509, 25)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'formEditPayItem
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(509, 270)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(525, 308)
        Me.Name = "formEditPayItem"
        Me.ShowInTaskbar = False
        Me.Text = "Edit Pay Item Attributes/Adhocs"
        Me.TopMost = True
        Me.TabControlMain.ResumeLayout(False)
        Me.TabPageAttributes.ResumeLayout(False)
        Me.TabPageAttributes.PerformLayout()
        CType(Me.PictureBoxBlockIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageAdhocs.ResumeLayout(False)
        CType(Me.DataGridViewAdhocs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripAdhocsEdit.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControlMain As System.Windows.Forms.TabControl
    Friend WithEvents TabPageAttributes As System.Windows.Forms.TabPage
    Friend WithEvents TabPageAdhocs As System.Windows.Forms.TabPage
    Friend WithEvents DataGridViewAdhocs As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStripAdhocsEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents InsertToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxBlockScale As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxBlock As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxLayer As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxComputeMethod As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxDescription As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxItemID As System.Windows.Forms.TextBox
    Friend WithEvents ColumnAdhocName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnAdhocType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColumnAdhocLocked As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColumnAdhocValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents PictureBoxBlockIcon As System.Windows.Forms.PictureBox
    Friend WithEvents TextBoxBlockLibrary As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents ComboBoxMethodType As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents TextBoxQuantityFactor As TextBox
    Friend WithEvents LabelListedinBOEDatabaseasValid As Label
    Friend WithEvents Label9 As Label
End Class
End Namespace
