Namespace EntityManager
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formLayerWarning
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
        Me.CheckBoxisValidLayerWarning = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelFilename = New System.Windows.Forms.Label()
        Me.LabelLayername = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.LabelEscape = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CheckBoxisValidLayerWarning
        '
        Me.CheckBoxisValidLayerWarning.AutoSize = True
        Me.CheckBoxisValidLayerWarning.BackColor = System.Drawing.Color.FromArgb(CType(CType(175, Byte), Integer), CType(CType(30, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.CheckBoxisValidLayerWarning.CheckAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CheckBoxisValidLayerWarning.Checked = True
        Me.CheckBoxisValidLayerWarning.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxisValidLayerWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxisValidLayerWarning.ForeColor = System.Drawing.Color.White
        Me.CheckBoxisValidLayerWarning.Location = New System.Drawing.Point(128, 186)
        Me.CheckBoxisValidLayerWarning.Margin = New System.Windows.Forms.Padding(0)
        Me.CheckBoxisValidLayerWarning.Name = "CheckBoxisValidLayerWarning"
        Me.CheckBoxisValidLayerWarning.Size = New System.Drawing.Size(45, 31)
        Me.CheckBoxisValidLayerWarning.TabIndex = 1
        Me.CheckBoxisValidLayerWarning.Text = "WARN"
        Me.CheckBoxisValidLayerWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.CheckBoxisValidLayerWarning, "Continue showing this warning message.")
        Me.CheckBoxisValidLayerWarning.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(175, Byte), Integer), CType(CType(30, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(42, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(216, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Current layer name is not valid for this file."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.Label1, "Click to close, ESC to Cancel")
        '
        'LabelFilename
        '
        Me.LabelFilename.BackColor = System.Drawing.Color.FromArgb(CType(CType(175, Byte), Integer), CType(CType(30, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.LabelFilename.ForeColor = System.Drawing.Color.White
        Me.LabelFilename.Location = New System.Drawing.Point(42, 27)
        Me.LabelFilename.Name = "LabelFilename"
        Me.LabelFilename.Size = New System.Drawing.Size(216, 16)
        Me.LabelFilename.TabIndex = 3
        Me.LabelFilename.Text = "Sample Drawing Filename.dwg"
        Me.LabelFilename.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.LabelFilename, "Click to close, ESC to Cancel")
        '
        'LabelLayername
        '
        Me.LabelLayername.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.LabelLayername.BackColor = System.Drawing.Color.White
        Me.LabelLayername.Location = New System.Drawing.Point(85, 45)
        Me.LabelLayername.Name = "LabelLayername"
        Me.LabelLayername.Size = New System.Drawing.Size(130, 16)
        Me.LabelLayername.TabIndex = 4
        Me.LabelLayername.Text = "dp_Sample_Layer_name"
        Me.LabelLayername.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.LabelLayername, "Click to close, ESC to Cancel")
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Arial Narrow", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(175, Byte), Integer), CType(CType(30, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(111, 65)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 29)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "LAYER"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.Label2, "Click to close, ESC to Cancel")
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Arial Narrow", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(175, Byte), Integer), CType(CType(30, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(138, 122)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(25, 29)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "?"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.Label3, "Click to close, ESC to Cancel")
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(42, Byte), Integer), CType(CType(42, Byte), Integer), CType(CType(42, Byte), Integer))
        Me.ButtonCancel.Location = New System.Drawing.Point(213, 226)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'LabelEscape
        '
        Me.LabelEscape.AutoSize = True
        Me.LabelEscape.BackColor = System.Drawing.Color.Transparent
        Me.LabelEscape.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEscape.Location = New System.Drawing.Point(106, 98)
        Me.LabelEscape.Name = "LabelEscape"
        Me.LabelEscape.Size = New System.Drawing.Size(89, 13)
        Me.LabelEscape.TabIndex = 8
        Me.LabelEscape.Text = "ESC to Cancel"
        '
        'formLayerWarning
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(42, Byte), Integer), CType(CType(42, Byte), Integer), CType(CType(42, Byte), Integer))
        Me.BackgroundImage = My.Resources.Resources.BlankYieldSignBBG
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(300, 261)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelEscape)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelLayername)
        Me.Controls.Add(Me.LabelFilename)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CheckBoxisValidLayerWarning)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "formLayerWarning"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "formLayerWarning"
        Me.ToolTip1.SetToolTip(Me, "Click to close, ESC to Cancel")
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(42, Byte), Integer), CType(CType(42, Byte), Integer), CType(CType(42, Byte), Integer))
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBoxisValidLayerWarning As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents LabelFilename As Label
    Friend WithEvents LabelLayername As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ButtonCancel As Button
    Friend WithEvents LabelEscape As Label
End Class
End Namespace
