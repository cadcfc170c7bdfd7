Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataGridView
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
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.LayoutName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Layer = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Color = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Weight = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.LineType = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.OBjectID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Filename = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.FeatureDefinition = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cmsQCFix = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuItemFixLayer = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItemFixSymbology = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItemCreateException = New System.Windows.Forms.ToolStripMenuItem
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.ButtonExport = New System.Windows.Forms.Button
        Me.cbByLevel = New System.Windows.Forms.CheckBox
        Me.lblLockEncountered = New System.Windows.Forms.Label
        Me.lblLevel = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblWeight = New System.Windows.Forms.Label
        Me.lblLinestyle = New System.Windows.Forms.Label
        Me.btnColor = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblCritical = New System.Windows.Forms.Label
        Me.txtModelDetected = New System.Windows.Forms.TextBox
        Me.LabelRulename = New System.Windows.Forms.Label
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsQCFix.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LayoutName, Me.ObjectType, Me.Layer, Me.Color, Me.Weight, Me.LineType, Me.OBjectID, Me.Filename, Me.FeatureDefinition})
        Me.DataGridView1.ContextMenuStrip = Me.cmsQCFix
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.Location = New System.Drawing.Point(16, 59)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(641, 176)
        Me.DataGridView1.TabIndex = 0
        '
        'LayoutName
        '
        Me.LayoutName.HeaderText = "Model"
        Me.LayoutName.Name = "LayoutName"
        Me.LayoutName.ReadOnly = True
        '
        'ObjectType
        '
        Me.ObjectType.HeaderText = "Element Type (Level)"
        Me.ObjectType.Name = "ObjectType"
        Me.ObjectType.ReadOnly = True
        '
        'Layer
        '
        Me.Layer.HeaderText = "Invalid Level"
        Me.Layer.Name = "Layer"
        Me.Layer.ReadOnly = True
        '
        'Color
        '
        Me.Color.HeaderText = "Invalid Color"
        Me.Color.Name = "Color"
        Me.Color.ReadOnly = True
        '
        'Weight
        '
        Me.Weight.HeaderText = "Invalid Weight"
        Me.Weight.Name = "Weight"
        Me.Weight.ReadOnly = True
        '
        'LineType
        '
        Me.LineType.HeaderText = "Invalid Linestyle"
        Me.LineType.Name = "LineType"
        Me.LineType.ReadOnly = True
        '
        'OBjectID
        '
        Me.OBjectID.HeaderText = "ObjectID"
        Me.OBjectID.Name = "OBjectID"
        Me.OBjectID.ReadOnly = True
        Me.OBjectID.Visible = False
        '
        'Filename
        '
        Me.Filename.HeaderText = "Filename"
        Me.Filename.Name = "Filename"
        Me.Filename.ReadOnly = True
        Me.Filename.Visible = False
        '
        'FeatureDefinition
        '
        Me.FeatureDefinition.HeaderText = "Feature Definition"
        Me.FeatureDefinition.Name = "FeatureDefinition"
        Me.FeatureDefinition.ReadOnly = True
        '
        'cmsQCFix
        '
        Me.cmsQCFix.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuItemFixLayer, Me.menuItemFixSymbology, Me.menuItemCreateException})
        Me.cmsQCFix.Name = "ContextMenuStrip1"
        Me.cmsQCFix.Size = New System.Drawing.Size(164, 70)
        '
        'menuItemFixLayer
        '
        Me.menuItemFixLayer.Name = "menuItemFixLayer"
        Me.menuItemFixLayer.Size = New System.Drawing.Size(163, 22)
        Me.menuItemFixLayer.Text = "Fix Level"
        '
        'menuItemFixSymbology
        '
        Me.menuItemFixSymbology.Name = "menuItemFixSymbology"
        Me.menuItemFixSymbology.Size = New System.Drawing.Size(163, 22)
        Me.menuItemFixSymbology.Text = "Fix Symbology"
        '
        'menuItemCreateException
        '
        Me.menuItemCreateException.Name = "menuItemCreateException"
        Me.menuItemCreateException.Size = New System.Drawing.Size(163, 22)
        Me.menuItemCreateException.Text = "Create Exception"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(13, 13)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(39, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Label1"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(3, 12)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Close"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(486, 306)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ButtonExport)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnCancel)
        Me.SplitContainer1.Size = New System.Drawing.Size(176, 38)
        Me.SplitContainer1.SplitterDistance = 89
        Me.SplitContainer1.TabIndex = 4
        '
        'ButtonExport
        '
        Me.ButtonExport.Location = New System.Drawing.Point(11, 12)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.Size = New System.Drawing.Size(75, 23)
        Me.ButtonExport.TabIndex = 0
        Me.ButtonExport.Text = "Export"
        Me.ButtonExport.UseVisualStyleBackColor = True
        '
        'cbByLevel
        '
        Me.cbByLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbByLevel.AutoSize = True
        Me.cbByLevel.Checked = True
        Me.cbByLevel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbByLevel.Location = New System.Drawing.Point(16, 241)
        Me.cbByLevel.Name = "cbByLevel"
        Me.cbByLevel.Size = New System.Drawing.Size(273, 17)
        Me.cbByLevel.TabIndex = 5
        Me.cbByLevel.Text = "When correcting levels, set all symbology to ByLevel"
        Me.cbByLevel.UseVisualStyleBackColor = True
        '
        'lblLockEncountered
        '
        Me.lblLockEncountered.AutoSize = True
        Me.lblLockEncountered.ForeColor = System.Drawing.Color.Red
        Me.lblLockEncountered.Location = New System.Drawing.Point(13, 250)
        Me.lblLockEncountered.Name = "lblLockEncountered"
        Me.lblLockEncountered.Size = New System.Drawing.Size(0, 13)
        Me.lblLockEncountered.TabIndex = 6
        '
        'lblLevel
        '
        Me.lblLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLevel.AutoSize = True
        Me.lblLevel.Font = New System.Drawing.Font("Monospac821 BT", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLevel.Location = New System.Drawing.Point(16, 266)
        Me.lblLevel.Name = "lblLevel"
        Me.lblLevel.Size = New System.Drawing.Size(49, 14)
        Me.lblLevel.TabIndex = 9
        Me.lblLevel.Text = "Label1"
        '
        'lblColor
        '
        Me.lblColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblColor.AutoSize = True
        Me.lblColor.Font = New System.Drawing.Font("Monospac821 BT", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColor.Location = New System.Drawing.Point(16, 288)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(49, 14)
        Me.lblColor.TabIndex = 10
        Me.lblColor.Text = "Label1"
        '
        'lblWeight
        '
        Me.lblWeight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblWeight.AutoSize = True
        Me.lblWeight.Font = New System.Drawing.Font("Monospac821 BT", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeight.Location = New System.Drawing.Point(16, 310)
        Me.lblWeight.Name = "lblWeight"
        Me.lblWeight.Size = New System.Drawing.Size(49, 14)
        Me.lblWeight.TabIndex = 11
        Me.lblWeight.Text = "Label1"
        '
        'lblLinestyle
        '
        Me.lblLinestyle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLinestyle.AutoSize = True
        Me.lblLinestyle.Font = New System.Drawing.Font("Monospac821 BT", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLinestyle.Location = New System.Drawing.Point(16, 332)
        Me.lblLinestyle.Name = "lblLinestyle"
        Me.lblLinestyle.Size = New System.Drawing.Size(49, 14)
        Me.lblLinestyle.TabIndex = 12
        Me.lblLinestyle.Text = "Label1"
        '
        'btnColor
        '
        Me.btnColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnColor.BackColor = System.Drawing.Color.Magenta
        Me.btnColor.Location = New System.Drawing.Point(627, 268)
        Me.btnColor.Name = "btnColor"
        Me.btnColor.Size = New System.Drawing.Size(30, 23)
        Me.btnColor.TabIndex = 13
        Me.btnColor.UseVisualStyleBackColor = False
        Me.btnColor.Visible = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(564, 273)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Hilite Color"
        Me.Label1.Visible = False
        '
        'lblCritical
        '
        Me.lblCritical.AutoSize = True
        Me.lblCritical.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCritical.Location = New System.Drawing.Point(13, 34)
        Me.lblCritical.Name = "lblCritical"
        Me.lblCritical.Size = New System.Drawing.Size(93, 13)
        Me.lblCritical.TabIndex = 15
        Me.lblCritical.Text = "Critical File Status:"
        '
        'txtModelDetected
        '
        Me.txtModelDetected.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.txtModelDetected.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtModelDetected.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtModelDetected.Location = New System.Drawing.Point(241, 273)
        Me.txtModelDetected.Multiline = True
        Me.txtModelDetected.Name = "txtModelDetected"
        Me.txtModelDetected.ReadOnly = True
        Me.txtModelDetected.Size = New System.Drawing.Size(238, 68)
        Me.txtModelDetected.TabIndex = 16
        Me.txtModelDetected.Text = "  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  Invalid Elements detected in Civil Model(s):" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  Symbology corrections should be m" & _
            "ade to the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  Feature Definition that created these elements." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'LabelRulename
        '
        Me.LabelRulename.AutoSize = True
        Me.LabelRulename.Location = New System.Drawing.Point(197, 0)
        Me.LabelRulename.Name = "LabelRulename"
        Me.LabelRulename.Size = New System.Drawing.Size(0, 13)
        Me.LabelRulename.TabIndex = 17
        Me.LabelRulename.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.LabelRulename)
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(457, 31)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(200, 22)
        Me.FlowLayoutPanel1.TabIndex = 18
        '
        'frmDataGridView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(674, 356)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.txtModelDetected)
        Me.Controls.Add(Me.lblCritical)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnColor)
        Me.Controls.Add(Me.lblLinestyle)
        Me.Controls.Add(Me.lblWeight)
        Me.Controls.Add(Me.lblColor)
        Me.Controls.Add(Me.lblLevel)
        Me.Controls.Add(Me.lblLockEncountered)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cbByLevel)
        Me.Controls.Add(Me.DataGridView1)
        Me.MinimumSize = New System.Drawing.Size(690, 395)
        Me.Name = "frmDataGridView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopMost = True
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsQCFix.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents cmsQCFix As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuItemFixLayer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemFixSymbology As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemCreateException As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbByLevel As System.Windows.Forms.CheckBox
    Friend WithEvents lblLockEncountered As System.Windows.Forms.Label
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblWeight As System.Windows.Forms.Label
    Friend WithEvents lblLinestyle As System.Windows.Forms.Label
    Friend WithEvents btnColor As System.Windows.Forms.Button
    Friend WithEvents lblCritical As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtModelDetected As System.Windows.Forms.TextBox
    Friend WithEvents LayoutName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Layer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Color As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Weight As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LineType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OBjectID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Filename As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FeatureDefinition As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LabelRulename As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ButtonExport As System.Windows.Forms.Button

End Class
