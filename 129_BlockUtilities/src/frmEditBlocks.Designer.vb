<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditBlocks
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
		Me.CheckBoxScale = New System.Windows.Forms.CheckBox()
		Me.CheckBoxAnnotative = New System.Windows.Forms.CheckBox()
		Me.TextBoxScale = New System.Windows.Forms.TextBox()
		Me.ButtonCANCEL = New System.Windows.Forms.Button()
		Me.ButtonOK = New System.Windows.Forms.Button()
		Me.ComboBoxAnnotative = New System.Windows.Forms.ComboBox()
		Me.TextBoxRotation = New System.Windows.Forms.TextBox()
		Me.CheckBoxRotation = New System.Windows.Forms.CheckBox()
		Me.SuspendLayout()
		'
		'CheckBoxScale
		'
		Me.CheckBoxScale.AutoSize = True
		Me.CheckBoxScale.Location = New System.Drawing.Point(12, 36)
		Me.CheckBoxScale.Name = "CheckBoxScale"
		Me.CheckBoxScale.Size = New System.Drawing.Size(53, 17)
		Me.CheckBoxScale.TabIndex = 0
		Me.CheckBoxScale.Text = "Scale"
		Me.CheckBoxScale.UseVisualStyleBackColor = True
		'
		'CheckBoxAnnotative
		'
		Me.CheckBoxAnnotative.AutoSize = True
		Me.CheckBoxAnnotative.Location = New System.Drawing.Point(12, 9)
		Me.CheckBoxAnnotative.Name = "CheckBoxAnnotative"
		Me.CheckBoxAnnotative.Size = New System.Drawing.Size(77, 17)
		Me.CheckBoxAnnotative.TabIndex = 1
		Me.CheckBoxAnnotative.Text = "Annotative"
		Me.CheckBoxAnnotative.UseVisualStyleBackColor = True
		'
		'TextBoxScale
		'
		Me.TextBoxScale.Enabled = False
		Me.TextBoxScale.Location = New System.Drawing.Point(88, 34)
		Me.TextBoxScale.Name = "TextBoxScale"
		Me.TextBoxScale.Size = New System.Drawing.Size(102, 20)
		Me.TextBoxScale.TabIndex = 2
		'
		'ButtonCANCEL
		'
		Me.ButtonCANCEL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ButtonCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonCANCEL.Location = New System.Drawing.Point(116, 91)
		Me.ButtonCANCEL.Name = "ButtonCANCEL"
		Me.ButtonCANCEL.Size = New System.Drawing.Size(75, 23)
		Me.ButtonCANCEL.TabIndex = 3
		Me.ButtonCANCEL.Text = "CANCEL"
		Me.ButtonCANCEL.UseVisualStyleBackColor = True
		'
		'ButtonOK
		'
		Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ButtonOK.Location = New System.Drawing.Point(8, 91)
		Me.ButtonOK.Name = "ButtonOK"
		Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
		Me.ButtonOK.TabIndex = 4
		Me.ButtonOK.Text = "OK"
		Me.ButtonOK.UseVisualStyleBackColor = True
		'
		'ComboBoxAnnotative
		'
		Me.ComboBoxAnnotative.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBoxAnnotative.Enabled = False
		Me.ComboBoxAnnotative.FormattingEnabled = True
		Me.ComboBoxAnnotative.Items.AddRange(New Object() {"True", "False"})
		Me.ComboBoxAnnotative.Location = New System.Drawing.Point(88, 7)
		Me.ComboBoxAnnotative.Name = "ComboBoxAnnotative"
		Me.ComboBoxAnnotative.Size = New System.Drawing.Size(102, 21)
		Me.ComboBoxAnnotative.TabIndex = 5
		'
		'TextBoxRotation
		'
		Me.TextBoxRotation.Enabled = False
		Me.TextBoxRotation.Location = New System.Drawing.Point(88, 60)
		Me.TextBoxRotation.Name = "TextBoxRotation"
		Me.TextBoxRotation.Size = New System.Drawing.Size(102, 20)
		Me.TextBoxRotation.TabIndex = 7
		'
		'CheckBoxRotation
		'
		Me.CheckBoxRotation.AutoSize = True
		Me.CheckBoxRotation.Location = New System.Drawing.Point(12, 62)
		Me.CheckBoxRotation.Name = "CheckBoxRotation"
		Me.CheckBoxRotation.Size = New System.Drawing.Size(66, 17)
		Me.CheckBoxRotation.TabIndex = 6
		Me.CheckBoxRotation.Text = "Rotation"
		Me.CheckBoxRotation.UseVisualStyleBackColor = True
		'
		'frmEditBlocks
		'
		Me.AcceptButton = Me.ButtonOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.ButtonCANCEL
		Me.ClientSize = New System.Drawing.Size(198, 120)
		Me.ControlBox = False
		Me.Controls.Add(Me.TextBoxRotation)
		Me.Controls.Add(Me.CheckBoxRotation)
		Me.Controls.Add(Me.ComboBoxAnnotative)
		Me.Controls.Add(Me.ButtonOK)
		Me.Controls.Add(Me.ButtonCANCEL)
		Me.Controls.Add(Me.TextBoxScale)
		Me.Controls.Add(Me.CheckBoxAnnotative)
		Me.Controls.Add(Me.CheckBoxScale)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Name = "frmEditBlocks"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Edit Blocks Attributes"
		Me.TopMost = True
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents CheckBoxScale As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAnnotative As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxScale As System.Windows.Forms.TextBox
    Friend WithEvents ButtonCANCEL As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ComboBoxAnnotative As System.Windows.Forms.ComboBox
    Friend WithEvents TextBoxRotation As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxRotation As System.Windows.Forms.CheckBox
End Class
