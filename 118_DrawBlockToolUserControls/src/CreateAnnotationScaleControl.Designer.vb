<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateAnnotationScaleControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.GroupBoxScaleName = New System.Windows.Forms.GroupBox()
        Me.LabelScaleName = New System.Windows.Forms.Label()
        Me.GroupBoxScaleProperties = New System.Windows.Forms.GroupBox()
        Me.TextBoxDrawingUnits = New System.Windows.Forms.TextBox()
        Me.TextBoxPaperUnits = New System.Windows.Forms.TextBox()
        Me.LabelDrawingUnits = New System.Windows.Forms.Label()
        Me.LabelPaperUnits = New System.Windows.Forms.Label()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.TextBoxScaleName = New System.Windows.Forms.TextBox()
        Me.GroupBoxScaleName.SuspendLayout()
        Me.GroupBoxScaleProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxScaleName
        '
        Me.GroupBoxScaleName.Controls.Add(Me.TextBoxScaleName)
        Me.GroupBoxScaleName.Controls.Add(Me.LabelScaleName)
        Me.GroupBoxScaleName.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GroupBoxScaleName.Location = New System.Drawing.Point(15, 12)
        Me.GroupBoxScaleName.Name = "GroupBoxScaleName"
        Me.GroupBoxScaleName.Size = New System.Drawing.Size(260, 75)
        Me.GroupBoxScaleName.TabIndex = 0
        Me.GroupBoxScaleName.TabStop = False
        Me.GroupBoxScaleName.Text = "Scale Name"
        '
        'LabelScaleName
        '
        Me.LabelScaleName.AutoSize = True
        Me.LabelScaleName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelScaleName.Location = New System.Drawing.Point(10, 21)
        Me.LabelScaleName.Name = "LabelScaleName"
        Me.LabelScaleName.Size = New System.Drawing.Size(142, 13)
        Me.LabelScaleName.TabIndex = 0
        Me.LabelScaleName.Text = "Name appearing in scale list:"
        '
        'GroupBoxScaleProperties
        '
        Me.GroupBoxScaleProperties.Controls.Add(Me.TextBoxDrawingUnits)
        Me.GroupBoxScaleProperties.Controls.Add(Me.TextBoxPaperUnits)
        Me.GroupBoxScaleProperties.Controls.Add(Me.LabelDrawingUnits)
        Me.GroupBoxScaleProperties.Controls.Add(Me.LabelPaperUnits)
        Me.GroupBoxScaleProperties.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GroupBoxScaleProperties.Location = New System.Drawing.Point(15, 94)
        Me.GroupBoxScaleProperties.Name = "GroupBoxScaleProperties"
        Me.GroupBoxScaleProperties.Size = New System.Drawing.Size(260, 75)
        Me.GroupBoxScaleProperties.TabIndex = 1
        Me.GroupBoxScaleProperties.TabStop = False
        Me.GroupBoxScaleProperties.Text = "Scale Properties"
        '
        'TextBoxDrawingUnits
        '
        Me.TextBoxDrawingUnits.Location = New System.Drawing.Point(147, 38)
        Me.TextBoxDrawingUnits.Name = "TextBoxDrawingUnits"
        Me.TextBoxDrawingUnits.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxDrawingUnits.TabIndex = 3
        '
        'TextBoxPaperUnits
        '
        Me.TextBoxPaperUnits.Location = New System.Drawing.Point(13, 38)
        Me.TextBoxPaperUnits.Name = "TextBoxPaperUnits"
        Me.TextBoxPaperUnits.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxPaperUnits.TabIndex = 2
        '
        'LabelDrawingUnits
        '
        Me.LabelDrawingUnits.AutoSize = True
        Me.LabelDrawingUnits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDrawingUnits.Location = New System.Drawing.Point(144, 21)
        Me.LabelDrawingUnits.Name = "LabelDrawingUnits"
        Me.LabelDrawingUnits.Size = New System.Drawing.Size(74, 13)
        Me.LabelDrawingUnits.TabIndex = 1
        Me.LabelDrawingUnits.Text = "Drawing units:"
        '
        'LabelPaperUnits
        '
        Me.LabelPaperUnits.AutoSize = True
        Me.LabelPaperUnits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelPaperUnits.Location = New System.Drawing.Point(10, 21)
        Me.LabelPaperUnits.Name = "LabelPaperUnits"
        Me.LabelPaperUnits.Size = New System.Drawing.Size(63, 13)
        Me.LabelPaperUnits.TabIndex = 0
        Me.LabelPaperUnits.Text = "Paper units:"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(70, 175)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(151, 175)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'TextBoxScaleName
        '
        Me.TextBoxScaleName.Location = New System.Drawing.Point(13, 37)
        Me.TextBoxScaleName.Name = "TextBoxScaleName"
        Me.TextBoxScaleName.Size = New System.Drawing.Size(234, 20)
        Me.TextBoxScaleName.TabIndex = 1
        '
        'NewAnnotationScaleControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.GroupBoxScaleProperties)
        Me.Controls.Add(Me.GroupBoxScaleName)
        Me.Name = "NewAnnotationScaleControl"
        Me.Size = New System.Drawing.Size(289, 207)
        Me.GroupBoxScaleName.ResumeLayout(False)
        Me.GroupBoxScaleName.PerformLayout()
        Me.GroupBoxScaleProperties.ResumeLayout(False)
        Me.GroupBoxScaleProperties.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBoxScaleName As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxScaleProperties As System.Windows.Forms.GroupBox
    Friend WithEvents LabelScaleName As System.Windows.Forms.Label
    Friend WithEvents TextBoxDrawingUnits As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPaperUnits As System.Windows.Forms.TextBox
    Friend WithEvents LabelDrawingUnits As System.Windows.Forms.Label
    Friend WithEvents LabelPaperUnits As System.Windows.Forms.Label
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents TextBoxScaleName As System.Windows.Forms.TextBox
End Class
