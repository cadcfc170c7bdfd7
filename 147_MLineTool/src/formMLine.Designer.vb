<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formMLine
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
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.buttonAdd = New System.Windows.Forms.Button()
        Me.buttonRemove = New System.Windows.Forms.Button()
        Me.buttonSave = New System.Windows.Forms.Button()
        Me.buttonDraw = New System.Windows.Forms.Button()
        Me.buttonNew = New System.Windows.Forms.Button()
        Me.buttonOpen = New System.Windows.Forms.Button()
        Me.toolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.buttonSelectEntity = New System.Windows.Forms.Button()
        Me.buttonRefreshAlignments = New System.Windows.Forms.Button()
        Me.labelSelectedEntity = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comboBoxAssociateAlignment = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxEraseEntity = New System.Windows.Forms.CheckBox()
        Me.TextBoxOffset = New System.Windows.Forms.TextBox()
        Me.LabelOffset = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LabelOffsetBuffer = New System.Windows.Forms.Label()
        Me.TextBoxEndPoint = New System.Windows.Forms.TextBox()
        Me.TextBoxBeginPoint = New System.Windows.Forms.TextBox()
        Me.ButtonSelectEndPoint = New System.Windows.Forms.Button()
        Me.ButtonSelectBeginPoint = New System.Windows.Forms.Button()
        Me.LabelEnd = New System.Windows.Forms.Label()
        Me.LabelBegin = New System.Windows.Forms.Label()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(12, 281)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(462, 213)
        Me.DataGridView1.TabIndex = 14
        '
        'buttonAdd
        '
        Me.buttonAdd.Location = New System.Drawing.Point(15, 250)
        Me.buttonAdd.Name = "buttonAdd"
        Me.buttonAdd.Size = New System.Drawing.Size(25, 25)
        Me.buttonAdd.TabIndex = 9
        Me.buttonAdd.Text = "+"
        Me.toolTips.SetToolTip(Me.buttonAdd, "Add a new subline to the multi-line pattern")
        Me.buttonAdd.UseVisualStyleBackColor = True
        '
        'buttonRemove
        '
        Me.buttonRemove.Location = New System.Drawing.Point(46, 250)
        Me.buttonRemove.Name = "buttonRemove"
        Me.buttonRemove.Size = New System.Drawing.Size(25, 25)
        Me.buttonRemove.TabIndex = 10
        Me.buttonRemove.Text = "-"
        Me.toolTips.SetToolTip(Me.buttonRemove, "Remove a subline from the multi-line pattern")
        Me.buttonRemove.UseVisualStyleBackColor = True
        '
        'buttonSave
        '
        Me.buttonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonSave.Location = New System.Drawing.Point(323, 248)
        Me.buttonSave.Name = "buttonSave"
        Me.buttonSave.Size = New System.Drawing.Size(75, 25)
        Me.buttonSave.TabIndex = 12
        Me.buttonSave.Text = "Save"
        Me.toolTips.SetToolTip(Me.buttonSave, "Save the current multi-line pattern")
        Me.buttonSave.UseVisualStyleBackColor = True
        '
        'buttonDraw
        '
        Me.buttonDraw.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonDraw.Location = New System.Drawing.Point(168, 503)
        Me.buttonDraw.Name = "buttonDraw"
        Me.buttonDraw.Size = New System.Drawing.Size(149, 45)
        Me.buttonDraw.TabIndex = 15
        Me.buttonDraw.Text = "Draw Multi-Line"
        Me.toolTips.SetToolTip(Me.buttonDraw, "Draw the multi-line pattern")
        Me.buttonDraw.UseVisualStyleBackColor = True
        '
        'buttonNew
        '
        Me.buttonNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonNew.ForeColor = System.Drawing.SystemColors.ControlText
        Me.buttonNew.Location = New System.Drawing.Point(244, 248)
        Me.buttonNew.Name = "buttonNew"
        Me.buttonNew.Size = New System.Drawing.Size(75, 25)
        Me.buttonNew.TabIndex = 11
        Me.buttonNew.Text = "New"
        Me.toolTips.SetToolTip(Me.buttonNew, "Create a new multi-line pattern")
        Me.buttonNew.UseVisualStyleBackColor = True
        '
        'buttonOpen
        '
        Me.buttonOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOpen.Location = New System.Drawing.Point(402, 248)
        Me.buttonOpen.Name = "buttonOpen"
        Me.buttonOpen.Size = New System.Drawing.Size(75, 25)
        Me.buttonOpen.TabIndex = 13
        Me.buttonOpen.Text = "Open"
        Me.toolTips.SetToolTip(Me.buttonOpen, "Open a multi-line pattern")
        Me.buttonOpen.UseVisualStyleBackColor = True
        '
        'buttonSelectEntity
        '
        Me.buttonSelectEntity.Image = My.Resources.Resources.SelectEntity
        Me.buttonSelectEntity.Location = New System.Drawing.Point(9, 40)
        Me.buttonSelectEntity.Name = "buttonSelectEntity"
        Me.buttonSelectEntity.Size = New System.Drawing.Size(25, 25)
        Me.buttonSelectEntity.TabIndex = 0
        Me.buttonSelectEntity.Text = "..."
        Me.toolTips.SetToolTip(Me.buttonSelectEntity, "Select a entity to use to place the multi-line pattern")
        Me.buttonSelectEntity.UseVisualStyleBackColor = True
        '
        'buttonRefreshAlignments
        '
        Me.buttonRefreshAlignments.Image = My.Resources.Resources.Refresh
        Me.buttonRefreshAlignments.Location = New System.Drawing.Point(15, 215)
        Me.buttonRefreshAlignments.Name = "buttonRefreshAlignments"
        Me.buttonRefreshAlignments.Size = New System.Drawing.Size(25, 25)
        Me.buttonRefreshAlignments.TabIndex = 7
        Me.buttonRefreshAlignments.Text = "..."
        Me.toolTips.SetToolTip(Me.buttonRefreshAlignments, "Refresh the list of alignments from the current drawing")
        Me.buttonRefreshAlignments.UseVisualStyleBackColor = True
        '
        'labelSelectedEntity
        '
        Me.labelSelectedEntity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelSelectedEntity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelSelectedEntity.ForeColor = System.Drawing.SystemColors.WindowText
        Me.labelSelectedEntity.Location = New System.Drawing.Point(40, 42)
        Me.labelSelectedEntity.Name = "labelSelectedEntity"
        Me.labelSelectedEntity.Size = New System.Drawing.Size(151, 23)
        Me.labelSelectedEntity.TabIndex = 12
        Me.labelSelectedEntity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(12, 199)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Associate Alignment"
        '
        'comboBoxAssociateAlignment
        '
        Me.comboBoxAssociateAlignment.FormattingEnabled = True
        Me.comboBoxAssociateAlignment.Location = New System.Drawing.Point(48, 219)
        Me.comboBoxAssociateAlignment.Name = "comboBoxAssociateAlignment"
        Me.comboBoxAssociateAlignment.Size = New System.Drawing.Size(183, 21)
        Me.comboBoxAssociateAlignment.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(116, 199)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "(for Quantity Takeoff)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(6, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(156, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Select Entity to Place Multi-Line"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.CheckBoxEraseEntity)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.labelSelectedEntity)
        Me.GroupBox1.Controls.Add(Me.buttonSelectEntity)
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(462, 81)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Entity Used for Placement"
        '
        'CheckBoxEraseEntity
        '
        Me.CheckBoxEraseEntity.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxEraseEntity.AutoSize = True
        Me.CheckBoxEraseEntity.Enabled = False
        Me.CheckBoxEraseEntity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxEraseEntity.Location = New System.Drawing.Point(329, 42)
        Me.CheckBoxEraseEntity.Name = "CheckBoxEraseEntity"
        Me.CheckBoxEraseEntity.Size = New System.Drawing.Size(119, 17)
        Me.CheckBoxEraseEntity.TabIndex = 1
        Me.CheckBoxEraseEntity.Text = "Erase existing entity"
        Me.CheckBoxEraseEntity.UseVisualStyleBackColor = True
        '
        'TextBoxOffset
        '
        Me.TextBoxOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOffset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxOffset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxOffset.Location = New System.Drawing.Point(329, 46)
        Me.TextBoxOffset.Name = "TextBoxOffset"
        Me.TextBoxOffset.Size = New System.Drawing.Size(125, 20)
        Me.TextBoxOffset.TabIndex = 6
        Me.TextBoxOffset.Text = "0.00"
        Me.TextBoxOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelOffset
        '
        Me.LabelOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelOffset.AutoSize = True
        Me.LabelOffset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelOffset.Location = New System.Drawing.Point(326, 30)
        Me.LabelOffset.Name = "LabelOffset"
        Me.LabelOffset.Size = New System.Drawing.Size(87, 13)
        Me.LabelOffset.TabIndex = 18
        Me.LabelOffset.Text = "Offset from Entity"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.LabelOffsetBuffer)
        Me.GroupBox2.Controls.Add(Me.TextBoxEndPoint)
        Me.GroupBox2.Controls.Add(Me.TextBoxBeginPoint)
        Me.GroupBox2.Controls.Add(Me.ButtonSelectEndPoint)
        Me.GroupBox2.Controls.Add(Me.TextBoxOffset)
        Me.GroupBox2.Controls.Add(Me.ButtonSelectBeginPoint)
        Me.GroupBox2.Controls.Add(Me.LabelOffset)
        Me.GroupBox2.Controls.Add(Me.LabelEnd)
        Me.GroupBox2.Controls.Add(Me.LabelBegin)
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GroupBox2.Location = New System.Drawing.Point(12, 99)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(462, 97)
        Me.GroupBox2.TabIndex = 17
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Multi-Line Placement Range"
        '
        'LabelOffsetBuffer
        '
        Me.LabelOffsetBuffer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelOffsetBuffer.AutoSize = True
        Me.LabelOffsetBuffer.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelOffsetBuffer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelOffsetBuffer.Location = New System.Drawing.Point(413, 30)
        Me.LabelOffsetBuffer.Name = "LabelOffsetBuffer"
        Me.LabelOffsetBuffer.Size = New System.Drawing.Size(41, 13)
        Me.LabelOffsetBuffer.TabIndex = 19
        Me.LabelOffsetBuffer.Text = "(Buffer)"
        '
        'TextBoxEndPoint
        '
        Me.TextBoxEndPoint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxEndPoint.Location = New System.Drawing.Point(46, 60)
        Me.TextBoxEndPoint.Name = "TextBoxEndPoint"
        Me.TextBoxEndPoint.Size = New System.Drawing.Size(145, 20)
        Me.TextBoxEndPoint.TabIndex = 4
        '
        'TextBoxBeginPoint
        '
        Me.TextBoxBeginPoint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxBeginPoint.Location = New System.Drawing.Point(46, 27)
        Me.TextBoxBeginPoint.Name = "TextBoxBeginPoint"
        Me.TextBoxBeginPoint.Size = New System.Drawing.Size(145, 20)
        Me.TextBoxBeginPoint.TabIndex = 2
        '
        'ButtonSelectEndPoint
        '
        Me.ButtonSelectEndPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelectEndPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonSelectEndPoint.Image = My.Resources.Resources.PickStation
        Me.ButtonSelectEndPoint.Location = New System.Drawing.Point(197, 58)
        Me.ButtonSelectEndPoint.Name = "ButtonSelectEndPoint"
        Me.ButtonSelectEndPoint.Size = New System.Drawing.Size(24, 25)
        Me.ButtonSelectEndPoint.TabIndex = 5
        Me.ButtonSelectEndPoint.UseVisualStyleBackColor = True
        '
        'ButtonSelectBeginPoint
        '
        Me.ButtonSelectBeginPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelectBeginPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonSelectBeginPoint.Image = My.Resources.Resources.PickStation
        Me.ButtonSelectBeginPoint.Location = New System.Drawing.Point(197, 25)
        Me.ButtonSelectBeginPoint.Name = "ButtonSelectBeginPoint"
        Me.ButtonSelectBeginPoint.Size = New System.Drawing.Size(24, 25)
        Me.ButtonSelectBeginPoint.TabIndex = 3
        Me.ButtonSelectBeginPoint.UseVisualStyleBackColor = True
        '
        'LabelEnd
        '
        Me.LabelEnd.AutoSize = True
        Me.LabelEnd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelEnd.Location = New System.Drawing.Point(6, 63)
        Me.LabelEnd.Name = "LabelEnd"
        Me.LabelEnd.Size = New System.Drawing.Size(26, 13)
        Me.LabelEnd.TabIndex = 1
        Me.LabelEnd.Text = "End"
        '
        'LabelBegin
        '
        Me.LabelBegin.AutoSize = True
        Me.LabelBegin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBegin.Location = New System.Drawing.Point(6, 29)
        Me.LabelBegin.Name = "LabelBegin"
        Me.LabelBegin.Size = New System.Drawing.Size(34, 13)
        Me.LabelBegin.TabIndex = 0
        Me.LabelBegin.Text = "Begin"
        '
        'formMLine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 560)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.buttonOpen)
        Me.Controls.Add(Me.buttonRefreshAlignments)
        Me.Controls.Add(Me.buttonNew)
        Me.Controls.Add(Me.comboBoxAssociateAlignment)
        Me.Controls.Add(Me.buttonDraw)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.buttonSave)
        Me.Controls.Add(Me.buttonRemove)
        Me.Controls.Add(Me.buttonAdd)
        Me.Controls.Add(Me.DataGridView1)
        Me.MinimumSize = New System.Drawing.Size(500, 380)
        Me.Name = "formMLine"
        Me.ShowIcon = False
        Me.Text = "PELTELIN Multi-Line"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents buttonAdd As System.Windows.Forms.Button
    Friend WithEvents buttonRemove As System.Windows.Forms.Button
    Friend WithEvents buttonSave As System.Windows.Forms.Button
    Friend WithEvents buttonDraw As System.Windows.Forms.Button
    Friend WithEvents buttonNew As System.Windows.Forms.Button
    Friend WithEvents buttonOpen As System.Windows.Forms.Button
    Friend WithEvents toolTips As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents buttonRefreshAlignments As System.Windows.Forms.Button
    Friend WithEvents comboBoxAssociateAlignment As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents labelSelectedEntity As System.Windows.Forms.Label
    Friend WithEvents buttonSelectEntity As System.Windows.Forms.Button
    Friend WithEvents TextBoxOffset As System.Windows.Forms.TextBox
    Friend WithEvents LabelOffset As System.Windows.Forms.Label
    Friend WithEvents CheckBoxEraseEntity As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonSelectEndPoint As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectBeginPoint As System.Windows.Forms.Button
    Friend WithEvents LabelEnd As System.Windows.Forms.Label
    Friend WithEvents LabelBegin As System.Windows.Forms.Label
    Friend WithEvents TextBoxBeginPoint As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxEndPoint As System.Windows.Forms.TextBox
    Friend WithEvents LabelOffsetBuffer As System.Windows.Forms.Label
End Class
