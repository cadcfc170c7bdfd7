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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataGridView))
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.LayoutName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Layer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Color = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Weight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LineType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OBjectID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Filename = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ActualLayer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsQCFix = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuItemFixLayer = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItemFixSymbology = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItemCreateException = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuitemZoomTo = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnQC = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.cbByLevel = New System.Windows.Forms.CheckBox()
        Me.lblCritical = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.LabelRulename = New System.Windows.Forms.Label()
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
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LayoutName, Me.ObjectType, Me.Layer, Me.Color, Me.Weight, Me.LineType, Me.OBjectID, Me.Filename, Me.ActualLayer})
        Me.DataGridView1.ContextMenuStrip = Me.cmsQCFix
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.Location = New System.Drawing.Point(16, 64)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(841, 298)
        Me.DataGridView1.TabIndex = 0
        '
        'LayoutName
        '
        Me.LayoutName.HeaderText = "Layout"
        Me.LayoutName.Name = "LayoutName"
        Me.LayoutName.ReadOnly = True
        '
        'ObjectType
        '
        Me.ObjectType.HeaderText = "Object Type (Layer)"
        Me.ObjectType.Name = "ObjectType"
        Me.ObjectType.ReadOnly = True
        '
        'Layer
        '
        Me.Layer.HeaderText = "Layer"
        Me.Layer.Name = "Layer"
        Me.Layer.ReadOnly = True
        '
        'Color
        '
        Me.Color.HeaderText = "Color"
        Me.Color.Name = "Color"
        Me.Color.ReadOnly = True
        '
        'Weight
        '
        Me.Weight.HeaderText = "Weight"
        Me.Weight.Name = "Weight"
        Me.Weight.ReadOnly = True
        '
        'LineType
        '
        Me.LineType.HeaderText = "LineType"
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
        'ActualLayer
        '
        Me.ActualLayer.HeaderText = "ActualLayer"
        Me.ActualLayer.Name = "ActualLayer"
        Me.ActualLayer.ReadOnly = True
        Me.ActualLayer.Visible = False
        '
        'cmsQCFix
        '
        Me.cmsQCFix.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuItemFixLayer, Me.menuItemFixSymbology, Me.menuItemCreateException, Me.menuitemZoomTo})
        Me.cmsQCFix.Name = "ContextMenuStrip1"
        Me.cmsQCFix.Size = New System.Drawing.Size(183, 92)
        '
        'menuItemFixLayer
        '
        Me.menuItemFixLayer.Name = "menuItemFixLayer"
        Me.menuItemFixLayer.Size = New System.Drawing.Size(182, 22)
        Me.menuItemFixLayer.Text = "Fix Layer"
        '
        'menuItemFixSymbology
        '
        Me.menuItemFixSymbology.Name = "menuItemFixSymbology"
        Me.menuItemFixSymbology.Size = New System.Drawing.Size(182, 22)
        Me.menuItemFixSymbology.Text = "Fix Object Properties"
        '
        'menuItemCreateException
        '
        Me.menuItemCreateException.Name = "menuItemCreateException"
        Me.menuItemCreateException.Size = New System.Drawing.Size(182, 22)
        Me.menuItemCreateException.Text = "Create Exception"
        '
        'menuitemZoomTo
        '
        Me.menuitemZoomTo.Name = "menuitemZoomTo"
        Me.menuitemZoomTo.Size = New System.Drawing.Size(182, 22)
        Me.menuitemZoomTo.Text = "Zoom To"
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
        'btnQC
        '
        Me.btnQC.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnQC.Location = New System.Drawing.Point(11, 12)
        Me.btnQC.Name = "btnQC"
        Me.btnQC.Size = New System.Drawing.Size(75, 23)
        Me.btnQC.TabIndex = 2
        Me.btnQC.Text = "Rescan"
        Me.btnQC.UseVisualStyleBackColor = True
        Me.btnQC.Visible = False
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
        Me.SplitContainer1.Location = New System.Drawing.Point(686, 373)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnQC)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnCancel)
        Me.SplitContainer1.Size = New System.Drawing.Size(176, 38)
        Me.SplitContainer1.SplitterDistance = 89
        Me.SplitContainer1.TabIndex = 4
        '
        'cbByLevel
        '
        Me.cbByLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbByLevel.AutoSize = True
        Me.cbByLevel.Checked = True
        Me.cbByLevel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbByLevel.Location = New System.Drawing.Point(16, 373)
        Me.cbByLevel.Name = "cbByLevel"
        Me.cbByLevel.Size = New System.Drawing.Size(305, 17)
        Me.cbByLevel.TabIndex = 5
        Me.cbByLevel.Text = "When correcting layers, set all Object Properties to ByLayer"
        Me.cbByLevel.UseVisualStyleBackColor = True
        '
        'lblCritical
        '
        Me.lblCritical.AutoSize = True
        Me.lblCritical.Location = New System.Drawing.Point(13, 38)
        Me.lblCritical.Name = "lblCritical"
        Me.lblCritical.Size = New System.Drawing.Size(96, 13)
        Me.lblCritical.TabIndex = 6
        Me.lblCritical.Text = "Critical File Status: "
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.LabelRulename)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(657, 37)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(200, 22)
        Me.FlowLayoutPanel1.TabIndex = 7
        '
        'LabelRulename
        '
        Me.LabelRulename.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelRulename.AutoSize = True
        Me.LabelRulename.Location = New System.Drawing.Point(3, 0)
        Me.LabelRulename.Name = "LabelRulename"
        Me.LabelRulename.Size = New System.Drawing.Size(0, 13)
        Me.LabelRulename.TabIndex = 0
        Me.LabelRulename.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmDataGridView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(874, 423)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.lblCritical)
        Me.Controls.Add(Me.cbByLevel)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.DataGridView1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(456, 310)
        Me.Name = "frmDataGridView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "QC Quick"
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
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnQC As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents cmsQCFix As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuItemFixLayer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemFixSymbology As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemCreateException As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LayoutName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Layer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Color As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Weight As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LineType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OBjectID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Filename As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ActualLayer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cbByLevel As System.Windows.Forms.CheckBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents lblCritical As System.Windows.Forms.Label
    Friend WithEvents menuitemZoomTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents LabelRulename As System.Windows.Forms.Label
End Class
