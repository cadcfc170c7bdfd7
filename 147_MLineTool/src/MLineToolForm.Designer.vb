<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MLineToolForm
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
    Me.ComboBoxStyles = New System.Windows.Forms.ComboBox()
    Me.ButtonLoadStyle = New System.Windows.Forms.Button()
    Me.ButtonCreateStyle = New System.Windows.Forms.Button()
    Me.ComboBoxLayers = New System.Windows.Forms.ComboBox()
    Me.ButtonDraw = New System.Windows.Forms.Button()
    Me.ButtonMLEdit = New System.Windows.Forms.Button()
    Me.ButtonCancel = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'ComboBoxStyles
    '
    Me.ComboBoxStyles.FormattingEnabled = True
    Me.ComboBoxStyles.Location = New System.Drawing.Point(12, 13)
    Me.ComboBoxStyles.Name = "ComboBoxStyles"
    Me.ComboBoxStyles.Size = New System.Drawing.Size(330, 21)
    Me.ComboBoxStyles.TabIndex = 0
    '
    'ButtonLoadStyle
    '
    Me.ButtonLoadStyle.Location = New System.Drawing.Point(12, 44)
    Me.ButtonLoadStyle.Name = "ButtonLoadStyle"
    Me.ButtonLoadStyle.Size = New System.Drawing.Size(75, 23)
    Me.ButtonLoadStyle.TabIndex = 1
    Me.ButtonLoadStyle.Text = "Load Style"
    Me.ButtonLoadStyle.UseVisualStyleBackColor = True
    '
    'ButtonCreateStyle
    '
    Me.ButtonCreateStyle.Location = New System.Drawing.Point(267, 44)
    Me.ButtonCreateStyle.Name = "ButtonCreateStyle"
    Me.ButtonCreateStyle.Size = New System.Drawing.Size(75, 23)
    Me.ButtonCreateStyle.TabIndex = 2
    Me.ButtonCreateStyle.Text = "Create Style"
    Me.ButtonCreateStyle.UseVisualStyleBackColor = True
    '
    'ComboBoxLayers
    '
    Me.ComboBoxLayers.FormattingEnabled = True
    Me.ComboBoxLayers.Location = New System.Drawing.Point(12, 83)
    Me.ComboBoxLayers.Name = "ComboBoxLayers"
    Me.ComboBoxLayers.Size = New System.Drawing.Size(330, 21)
    Me.ComboBoxLayers.TabIndex = 3
    '
    'ButtonDraw
    '
    Me.ButtonDraw.Location = New System.Drawing.Point(12, 122)
    Me.ButtonDraw.Name = "ButtonDraw"
    Me.ButtonDraw.Size = New System.Drawing.Size(75, 23)
    Me.ButtonDraw.TabIndex = 4
    Me.ButtonDraw.Text = "Draw MLine"
    Me.ButtonDraw.UseVisualStyleBackColor = True
    '
    'ButtonMLEdit
    '
    Me.ButtonMLEdit.Location = New System.Drawing.Point(139, 122)
    Me.ButtonMLEdit.Name = "ButtonMLEdit"
    Me.ButtonMLEdit.Size = New System.Drawing.Size(75, 23)
    Me.ButtonMLEdit.TabIndex = 5
    Me.ButtonMLEdit.Text = "MLEdit"
    Me.ButtonMLEdit.UseVisualStyleBackColor = True
    '
    'ButtonCancel
    '
    Me.ButtonCancel.Location = New System.Drawing.Point(266, 122)
    Me.ButtonCancel.Name = "ButtonCancel"
    Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
    Me.ButtonCancel.TabIndex = 6
    Me.ButtonCancel.Text = "Cancel"
    Me.ButtonCancel.UseVisualStyleBackColor = True
    '
    'MLineToolForm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(354, 165)
    Me.Controls.Add(Me.ButtonCancel)
    Me.Controls.Add(Me.ButtonMLEdit)
    Me.Controls.Add(Me.ButtonDraw)
    Me.Controls.Add(Me.ComboBoxLayers)
    Me.Controls.Add(Me.ButtonCreateStyle)
    Me.Controls.Add(Me.ButtonLoadStyle)
    Me.Controls.Add(Me.ComboBoxStyles)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
    Me.Name = "MLineToolForm"
    Me.ShowIcon = False
    Me.Text = "MLine Tool"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents ComboBoxStyles As System.Windows.Forms.ComboBox
  Friend WithEvents ButtonLoadStyle As System.Windows.Forms.Button
  Friend WithEvents ButtonCreateStyle As System.Windows.Forms.Button
  Friend WithEvents ComboBoxLayers As System.Windows.Forms.ComboBox
  Friend WithEvents ButtonDraw As System.Windows.Forms.Button
  Friend WithEvents ButtonMLEdit As System.Windows.Forms.Button
  Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
