<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTranslationGridView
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
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.LayoutName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Layer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OBjectID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Filename = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsQCTranslation = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuItemFixLayer = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnQC = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.cbByLevel = New System.Windows.Forms.CheckBox()
        Me.lblLockEncountered = New System.Windows.Forms.Label()
        Me.lblElementType = New System.Windows.Forms.Label()
        Me.lblModelName = New System.Windows.Forms.Label()
        Me.lblLevel = New System.Windows.Forms.Label()
        Me.lblColor = New System.Windows.Forms.Label()
        Me.lblWeight = New System.Windows.Forms.Label()
        Me.lblLinestyle = New System.Windows.Forms.Label()
        Me.btnColor = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCritical = New System.Windows.Forms.Label()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsQCTranslation.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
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
        Me.DataGridView1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LayoutName, Me.ObjectType, Me.Layer, Me.OBjectID, Me.Filename})
        Me.DataGridView1.ContextMenuStrip = Me.cmsQCTranslation
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.Location = New System.Drawing.Point(16, 70)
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
        Me.DataGridView1.Size = New System.Drawing.Size(637, 242)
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
        Me.ObjectType.HeaderText = "Element Type"
        Me.ObjectType.Name = "ObjectType"
        Me.ObjectType.ReadOnly = True
        '
        'Layer
        '
        Me.Layer.HeaderText = "Legacy Level"
        Me.Layer.Name = "Layer"
        Me.Layer.ReadOnly = True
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
        'cmsQCTranslation
        '
        Me.cmsQCTranslation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuItemFixLayer})
        Me.cmsQCTranslation.Name = "ContextMenuStrip1"
        Me.cmsQCTranslation.Size = New System.Drawing.Size(119, 26)
        '
        'menuItemFixLayer
        '
        Me.menuItemFixLayer.Name = "menuItemFixLayer"
        Me.menuItemFixLayer.Size = New System.Drawing.Size(118, 22)
        Me.menuItemFixLayer.Text = "Fix Level"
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
        Me.SplitContainer1.Location = New System.Drawing.Point(482, 385)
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
        Me.cbByLevel.Location = New System.Drawing.Point(17, 320)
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
        'lblElementType
        '
        Me.lblElementType.AutoSize = True
        Me.lblElementType.Location = New System.Drawing.Point(410, 328)
        Me.lblElementType.Name = "lblElementType"
        Me.lblElementType.Size = New System.Drawing.Size(39, 13)
        Me.lblElementType.TabIndex = 7
        Me.lblElementType.Text = "Label1"
        Me.lblElementType.Visible = False
        '
        'lblModelName
        '
        Me.lblModelName.AutoSize = True
        Me.lblModelName.Location = New System.Drawing.Point(351, 328)
        Me.lblModelName.Name = "lblModelName"
        Me.lblModelName.Size = New System.Drawing.Size(39, 13)
        Me.lblModelName.TabIndex = 8
        Me.lblModelName.Text = "Label1"
        Me.lblModelName.Visible = False
        '
        'lblLevel
        '
        Me.lblLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLevel.AutoSize = True
        Me.lblLevel.Font = New System.Drawing.Font("Monospac821 BT", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLevel.Location = New System.Drawing.Point(18, 346)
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
        Me.lblColor.Location = New System.Drawing.Point(18, 369)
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
        Me.lblWeight.Location = New System.Drawing.Point(18, 392)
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
        Me.lblLinestyle.Location = New System.Drawing.Point(18, 415)
        Me.lblLinestyle.Name = "lblLinestyle"
        Me.lblLinestyle.Size = New System.Drawing.Size(49, 14)
        Me.lblLinestyle.TabIndex = 12
        Me.lblLinestyle.Text = "Label1"
        '
        'btnColor
        '
        Me.btnColor.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnColor.BackColor = System.Drawing.Color.Magenta
        Me.btnColor.Location = New System.Drawing.Point(625, 347)
        Me.btnColor.Name = "btnColor"
        Me.btnColor.Size = New System.Drawing.Size(30, 23)
        Me.btnColor.TabIndex = 13
        Me.btnColor.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(562, 352)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Hilite Color"
        '
        'lblCritical
        '
        Me.lblCritical.AutoSize = True
        Me.lblCritical.Location = New System.Drawing.Point(12, 42)
        Me.lblCritical.Name = "lblCritical"
        Me.lblCritical.Size = New System.Drawing.Size(93, 13)
        Me.lblCritical.TabIndex = 15
        Me.lblCritical.Text = "Critical File Status:"
        '
        'frmTranslationGridView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(670, 435)
        Me.Controls.Add(Me.lblCritical)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnColor)
        Me.Controls.Add(Me.lblLinestyle)
        Me.Controls.Add(Me.lblWeight)
        Me.Controls.Add(Me.lblColor)
        Me.Controls.Add(Me.lblLevel)
        Me.Controls.Add(Me.lblModelName)
        Me.Controls.Add(Me.lblElementType)
        Me.Controls.Add(Me.lblLockEncountered)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cbByLevel)
        Me.Controls.Add(Me.DataGridView1)
        Me.MinimumSize = New System.Drawing.Size(456, 310)
        Me.Name = "frmTranslationGridView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "QC Legacy"
        Me.TopMost = True
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsQCTranslation.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnQC As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents cmsQCTranslation As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuItemFixLayer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbByLevel As System.Windows.Forms.CheckBox
    Friend WithEvents lblLockEncountered As System.Windows.Forms.Label
    Friend WithEvents lblElementType As System.Windows.Forms.Label
    Friend WithEvents lblModelName As System.Windows.Forms.Label
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblWeight As System.Windows.Forms.Label
    Friend WithEvents lblLinestyle As System.Windows.Forms.Label
    Friend WithEvents btnColor As System.Windows.Forms.Button
    Friend WithEvents lblCritical As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LayoutName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Layer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OBjectID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Filename As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
