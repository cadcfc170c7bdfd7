<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fromPenStyles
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fromPenStyles))
        Me.StyleDisplayPanel = New System.Windows.Forms.Panel()
        Me.ComboBoxStyleName = New System.Windows.Forms.ComboBox()
        Me.ComboBoxColor = New System.Windows.Forms.ComboBox()
        Me.ComboBoxWeight = New System.Windows.Forms.ComboBox()
        Me.ComboBoxDashType = New System.Windows.Forms.ComboBox()
        Me.LabelStyleName = New System.Windows.Forms.Label()
        Me.LabelColor = New System.Windows.Forms.Label()
        Me.LabelWeight = New System.Windows.Forms.Label()
        Me.LabelDashType = New System.Windows.Forms.Label()
        Me.ButtonDone = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ShowAllStyles = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'StyleDisplayPanel
        '
        Me.StyleDisplayPanel.BackColor = System.Drawing.Color.Black
        Me.StyleDisplayPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.StyleDisplayPanel.ForeColor = System.Drawing.Color.White
        Me.StyleDisplayPanel.Location = New System.Drawing.Point(7, 116)
        Me.StyleDisplayPanel.Name = "StyleDisplayPanel"
        Me.StyleDisplayPanel.Size = New System.Drawing.Size(171, 33)
        Me.StyleDisplayPanel.TabIndex = 0
        '
        'ComboBoxStyleName
        '
        Me.ComboBoxStyleName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStyleName.FormattingEnabled = True
        Me.ComboBoxStyleName.Location = New System.Drawing.Point(56, 6)
        Me.ComboBoxStyleName.Name = "ComboBoxStyleName"
        Me.ComboBoxStyleName.Size = New System.Drawing.Size(122, 21)
        Me.ComboBoxStyleName.TabIndex = 1
        '
        'ComboBoxColor
        '
        Me.ComboBoxColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxColor.FormattingEnabled = True
        Me.ComboBoxColor.Location = New System.Drawing.Point(56, 34)
        Me.ComboBoxColor.Name = "ComboBoxColor"
        Me.ComboBoxColor.Size = New System.Drawing.Size(122, 21)
        Me.ComboBoxColor.TabIndex = 2
        '
        'ComboBoxWeight
        '
        Me.ComboBoxWeight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxWeight.FormattingEnabled = True
        Me.ComboBoxWeight.Location = New System.Drawing.Point(56, 62)
        Me.ComboBoxWeight.Name = "ComboBoxWeight"
        Me.ComboBoxWeight.Size = New System.Drawing.Size(122, 21)
        Me.ComboBoxWeight.TabIndex = 3
        '
        'ComboBoxDashType
        '
        Me.ComboBoxDashType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDashType.FormattingEnabled = True
        Me.ComboBoxDashType.Location = New System.Drawing.Point(56, 90)
        Me.ComboBoxDashType.Name = "ComboBoxDashType"
        Me.ComboBoxDashType.Size = New System.Drawing.Size(122, 21)
        Me.ComboBoxDashType.TabIndex = 4
        '
        'LabelStyleName
        '
        Me.LabelStyleName.AutoSize = True
        Me.LabelStyleName.Location = New System.Drawing.Point(7, 10)
        Me.LabelStyleName.Name = "LabelStyleName"
        Me.LabelStyleName.Size = New System.Drawing.Size(35, 13)
        Me.LabelStyleName.TabIndex = 5
        Me.LabelStyleName.Text = "Name"
        Me.LabelStyleName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelColor
        '
        Me.LabelColor.AutoSize = True
        Me.LabelColor.Location = New System.Drawing.Point(7, 38)
        Me.LabelColor.Name = "LabelColor"
        Me.LabelColor.Size = New System.Drawing.Size(31, 13)
        Me.LabelColor.TabIndex = 6
        Me.LabelColor.Text = "Color"
        Me.LabelColor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelWeight
        '
        Me.LabelWeight.AutoSize = True
        Me.LabelWeight.Location = New System.Drawing.Point(7, 66)
        Me.LabelWeight.Name = "LabelWeight"
        Me.LabelWeight.Size = New System.Drawing.Size(41, 13)
        Me.LabelWeight.TabIndex = 7
        Me.LabelWeight.Text = "Weight"
        Me.LabelWeight.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelDashType
        '
        Me.LabelDashType.AutoSize = True
        Me.LabelDashType.Location = New System.Drawing.Point(7, 94)
        Me.LabelDashType.Name = "LabelDashType"
        Me.LabelDashType.Size = New System.Drawing.Size(32, 13)
        Me.LabelDashType.TabIndex = 8
        Me.LabelDashType.Text = "Dash"
        Me.LabelDashType.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonDone
        '
        Me.ButtonDone.Location = New System.Drawing.Point(103, 155)
        Me.ButtonDone.Name = "ButtonDone"
        Me.ButtonDone.Size = New System.Drawing.Size(75, 23)
        Me.ButtonDone.TabIndex = 10
        Me.ButtonDone.Text = "Dismiss"
        Me.ToolTip1.SetToolTip(Me.ButtonDone, "Dismiss the dialog.")
        Me.ButtonDone.UseVisualStyleBackColor = True
        '
        'ShowAllStyles
        '
        Me.ShowAllStyles.AutoSize = True
        Me.ShowAllStyles.Location = New System.Drawing.Point(7, 158)
        Me.ShowAllStyles.Name = "CheckBox1"
        Me.ShowAllStyles.Size = New System.Drawing.Size(67, 17)
        Me.ShowAllStyles.TabIndex = 11
        Me.ShowAllStyles.Text = "Show All"
        Me.ToolTip1.SetToolTip(Me.ShowAllStyles, "Show All or just common styles")
        Me.ShowAllStyles.UseVisualStyleBackColor = True
        '
        'fromPenStyles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(183, 186)
        Me.Controls.Add(Me.ShowAllStyles)
        Me.Controls.Add(Me.ButtonDone)
        Me.Controls.Add(Me.LabelDashType)
        Me.Controls.Add(Me.LabelWeight)
        Me.Controls.Add(Me.LabelColor)
        Me.Controls.Add(Me.LabelStyleName)
        Me.Controls.Add(Me.ComboBoxDashType)
        Me.Controls.Add(Me.ComboBoxWeight)
        Me.Controls.Add(Me.ComboBoxColor)
        Me.Controls.Add(Me.ComboBoxStyleName)
        Me.Controls.Add(Me.StyleDisplayPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fromPenStyles"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Pen Styles"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StyleDisplayPanel As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxStyleName As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxColor As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxWeight As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxDashType As System.Windows.Forms.ComboBox
    Friend WithEvents LabelStyleName As System.Windows.Forms.Label
    Friend WithEvents LabelColor As System.Windows.Forms.Label
    Friend WithEvents LabelWeight As System.Windows.Forms.Label
    Friend WithEvents LabelDashType As System.Windows.Forms.Label
    Friend WithEvents ButtonDone As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ShowAllStyles As System.Windows.Forms.CheckBox
End Class
