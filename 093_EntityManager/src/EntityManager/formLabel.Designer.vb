Namespace EntityManager
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formLabel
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelTextHeight = New System.Windows.Forms.Label()
        Me.ComboBoxLayer = New System.Windows.Forms.ComboBox()
        Me.ComboBoxTextStyle = New System.Windows.Forms.ComboBox()
        Me.TextBoxTextRotation = New System.Windows.Forms.TextBox()
        Me.TextBoxTextHeight = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxDrawAreaText = New System.Windows.Forms.CheckBox()
        Me.TextBoxAreaPrefix = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ComboBoxReadout = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBoxPrecision = New System.Windows.Forms.ComboBox()
        Me.LabelReadout = New System.Windows.Forms.Label()
        Me.TextBoxIDPrefix = New System.Windows.Forms.TextBox()
        Me.textRotationButton = New System.Windows.Forms.Button()
        Me.ButtonTextHeight = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.buttonExitAndSave = New System.Windows.Forms.Button()
        Me.buttonLabelArea = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CheckBoxLabelAllAreas = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoLayer = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageMTextProperties = New System.Windows.Forms.TabPage()
        Me.PictureBoxLeaderAnnotative = New System.Windows.Forms.PictureBox()
        Me.ComboBoxLeaderStyle = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PictureBoxTextAnnotative = New System.Windows.Forms.PictureBox()
        Me.TabPageLabelProperties = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageMTextProperties.SuspendLayout()
        CType(Me.PictureBoxLeaderAnnotative, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxTextAnnotative, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageLabelProperties.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(35, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Font Style"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(42, 131)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Rotation"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelTextHeight
        '
        Me.LabelTextHeight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelTextHeight.AutoSize = True
        Me.LabelTextHeight.Location = New System.Drawing.Point(51, 104)
        Me.LabelTextHeight.Name = "LabelTextHeight"
        Me.LabelTextHeight.Size = New System.Drawing.Size(38, 13)
        Me.LabelTextHeight.TabIndex = 5
        Me.LabelTextHeight.Text = "Height"
        Me.LabelTextHeight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ComboBoxLayer
        '
        Me.ComboBoxLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxLayer.FormattingEnabled = True
        Me.ComboBoxLayer.Location = New System.Drawing.Point(104, 73)
        Me.ComboBoxLayer.Name = "ComboBoxLayer"
        Me.ComboBoxLayer.Size = New System.Drawing.Size(104, 21)
        Me.ComboBoxLayer.TabIndex = 1
        '
        'ComboBoxTextStyle
        '
        Me.ComboBoxTextStyle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxTextStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTextStyle.FormattingEnabled = True
        Me.ComboBoxTextStyle.Location = New System.Drawing.Point(104, 45)
        Me.ComboBoxTextStyle.Name = "ComboBoxTextStyle"
        Me.ComboBoxTextStyle.Size = New System.Drawing.Size(104, 21)
        Me.ComboBoxTextStyle.TabIndex = 2
        '
        'TextBoxTextRotation
        '
        Me.TextBoxTextRotation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTextRotation.Location = New System.Drawing.Point(104, 127)
        Me.TextBoxTextRotation.Name = "TextBoxTextRotation"
        Me.TextBoxTextRotation.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxTextRotation.TabIndex = 5
        '
        'TextBoxTextHeight
        '
        Me.TextBoxTextHeight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTextHeight.Location = New System.Drawing.Point(104, 100)
        Me.TextBoxTextHeight.Name = "TextBoxTextHeight"
        Me.TextBoxTextHeight.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxTextHeight.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBoxDrawAreaText)
        Me.GroupBox1.Controls.Add(Me.TextBoxAreaPrefix)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.ComboBoxReadout)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.ComboBoxPrecision)
        Me.GroupBox1.Controls.Add(Me.LabelReadout)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 49)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(221, 109)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Area Text - 2nd Line"
        '
        'CheckBoxDrawAreaText
        '
        Me.CheckBoxDrawAreaText.AutoSize = True
        Me.CheckBoxDrawAreaText.Location = New System.Drawing.Point(7, 19)
        Me.CheckBoxDrawAreaText.Name = "CheckBoxDrawAreaText"
        Me.CheckBoxDrawAreaText.Size = New System.Drawing.Size(15, 14)
        Me.CheckBoxDrawAreaText.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.CheckBoxDrawAreaText, "Include area text in label.")
        Me.CheckBoxDrawAreaText.UseVisualStyleBackColor = True
        '
        'TextBoxAreaPrefix
        '
        Me.TextBoxAreaPrefix.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxAreaPrefix.Location = New System.Drawing.Point(91, 20)
        Me.TextBoxAreaPrefix.Name = "TextBoxAreaPrefix"
        Me.TextBoxAreaPrefix.Size = New System.Drawing.Size(117, 20)
        Me.TextBoxAreaPrefix.TabIndex = 10
        Me.TextBoxAreaPrefix.Text = """"""
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(48, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(33, 13)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Prefix"
        '
        'ComboBoxReadout
        '
        Me.ComboBoxReadout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxReadout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxReadout.FormattingEnabled = True
        Me.ComboBoxReadout.Location = New System.Drawing.Point(91, 71)
        Me.ComboBoxReadout.Name = "ComboBoxReadout"
        Me.ComboBoxReadout.Size = New System.Drawing.Size(117, 21)
        Me.ComboBoxReadout.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(31, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Precision"
        '
        'ComboBoxPrecision
        '
        Me.ComboBoxPrecision.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxPrecision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPrecision.FormattingEnabled = True
        Me.ComboBoxPrecision.Location = New System.Drawing.Point(91, 45)
        Me.ComboBoxPrecision.Name = "ComboBoxPrecision"
        Me.ComboBoxPrecision.Size = New System.Drawing.Size(117, 21)
        Me.ComboBoxPrecision.TabIndex = 4
        '
        'LabelReadout
        '
        Me.LabelReadout.AutoSize = True
        Me.LabelReadout.Location = New System.Drawing.Point(33, 75)
        Me.LabelReadout.Name = "LabelReadout"
        Me.LabelReadout.Size = New System.Drawing.Size(48, 13)
        Me.LabelReadout.TabIndex = 3
        Me.LabelReadout.Text = "Readout"
        '
        'TextBoxIDPrefix
        '
        Me.TextBoxIDPrefix.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxIDPrefix.Location = New System.Drawing.Point(91, 17)
        Me.TextBoxIDPrefix.Name = "TextBoxIDPrefix"
        Me.TextBoxIDPrefix.Size = New System.Drawing.Size(117, 20)
        Me.TextBoxIDPrefix.TabIndex = 9
        Me.TextBoxIDPrefix.Text = """ID """
        '
        'textRotationButton
        '
        Me.textRotationButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textRotationButton.Image = My.Resources.Resources._Select
        Me.textRotationButton.Location = New System.Drawing.Point(186, 126)
        Me.textRotationButton.Name = "textRotationButton"
        Me.textRotationButton.Size = New System.Drawing.Size(22, 22)
        Me.textRotationButton.TabIndex = 6
        Me.textRotationButton.UseVisualStyleBackColor = True
        '
        'ButtonTextHeight
        '
        Me.ButtonTextHeight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonTextHeight.Image = My.Resources.Resources._Select
        Me.ButtonTextHeight.Location = New System.Drawing.Point(186, 99)
        Me.ButtonTextHeight.Name = "ButtonTextHeight"
        Me.ButtonTextHeight.Size = New System.Drawing.Size(22, 22)
        Me.ButtonTextHeight.TabIndex = 8
        Me.ButtonTextHeight.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(48, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(33, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Prefix"
        '
        'buttonExitAndSave
        '
        Me.buttonExitAndSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonExitAndSave.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.buttonExitAndSave.Location = New System.Drawing.Point(162, 197)
        Me.buttonExitAndSave.Name = "buttonExitAndSave"
        Me.buttonExitAndSave.Size = New System.Drawing.Size(75, 23)
        Me.buttonExitAndSave.TabIndex = 12
        Me.buttonExitAndSave.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.buttonExitAndSave, "Save changes and exit")
        Me.buttonExitAndSave.UseVisualStyleBackColor = True
        '
        'buttonLabelArea
        '
        Me.buttonLabelArea.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonLabelArea.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonLabelArea.Location = New System.Drawing.Point(81, 197)
        Me.buttonLabelArea.Name = "buttonLabelArea"
        Me.buttonLabelArea.Size = New System.Drawing.Size(75, 23)
        Me.buttonLabelArea.TabIndex = 11
        Me.buttonLabelArea.Text = "Label Areas"
        Me.ToolTip1.SetToolTip(Me.buttonLabelArea, "Create labels for hatch areas")
        Me.buttonLabelArea.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Location = New System.Drawing.Point(3, 147)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(87, 23)
        Me.buttonCancel.TabIndex = 0
        Me.buttonCancel.TabStop = False
        Me.buttonCancel.Text = "xCancelx"
        Me.buttonCancel.UseVisualStyleBackColor = True
        Me.buttonCancel.Visible = False
        '
        'CheckBoxLabelAllAreas
        '
        Me.CheckBoxLabelAllAreas.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxLabelAllAreas.AutoSize = True
        Me.CheckBoxLabelAllAreas.Location = New System.Drawing.Point(14, 201)
        Me.CheckBoxLabelAllAreas.Name = "CheckBoxLabelAllAreas"
        Me.CheckBoxLabelAllAreas.Size = New System.Drawing.Size(37, 17)
        Me.CheckBoxLabelAllAreas.TabIndex = 14
        Me.CheckBoxLabelAllAreas.Text = "All"
        Me.ToolTip1.SetToolTip(Me.CheckBoxLabelAllAreas, "Label all hatch areas that do not have labels")
        Me.CheckBoxLabelAllAreas.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoLayer
        '
        Me.CheckBoxAutoLayer.AutoSize = True
        Me.CheckBoxAutoLayer.Location = New System.Drawing.Point(9, 75)
        Me.CheckBoxAutoLayer.Name = "CheckBoxAutoLayer"
        Me.CheckBoxAutoLayer.Size = New System.Drawing.Size(83, 17)
        Me.CheckBoxAutoLayer.TabIndex = 18
        Me.CheckBoxAutoLayer.Text = "Auto - Layer"
        Me.CheckBoxAutoLayer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.CheckBoxAutoLayer, "Auto places text on same layer as hatch.")
        Me.CheckBoxAutoLayer.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageMTextProperties)
        Me.TabControl1.Controls.Add(Me.TabPageLabelProperties)
        Me.TabControl1.Location = New System.Drawing.Point(2, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(235, 187)
        Me.TabControl1.TabIndex = 13
        '
        'TabPageMTextProperties
        '
        Me.TabPageMTextProperties.Controls.Add(Me.CheckBoxAutoLayer)
        Me.TabPageMTextProperties.Controls.Add(Me.PictureBoxLeaderAnnotative)
        Me.TabPageMTextProperties.Controls.Add(Me.ComboBoxLeaderStyle)
        Me.TabPageMTextProperties.Controls.Add(Me.Label3)
        Me.TabPageMTextProperties.Controls.Add(Me.PictureBoxTextAnnotative)
        Me.TabPageMTextProperties.Controls.Add(Me.buttonCancel)
        Me.TabPageMTextProperties.Controls.Add(Me.ComboBoxLayer)
        Me.TabPageMTextProperties.Controls.Add(Me.LabelTextHeight)
        Me.TabPageMTextProperties.Controls.Add(Me.textRotationButton)
        Me.TabPageMTextProperties.Controls.Add(Me.ComboBoxTextStyle)
        Me.TabPageMTextProperties.Controls.Add(Me.ButtonTextHeight)
        Me.TabPageMTextProperties.Controls.Add(Me.Label4)
        Me.TabPageMTextProperties.Controls.Add(Me.TextBoxTextHeight)
        Me.TabPageMTextProperties.Controls.Add(Me.Label2)
        Me.TabPageMTextProperties.Controls.Add(Me.TextBoxTextRotation)
        Me.TabPageMTextProperties.Location = New System.Drawing.Point(4, 22)
        Me.TabPageMTextProperties.Name = "TabPageMTextProperties"
        Me.TabPageMTextProperties.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageMTextProperties.Size = New System.Drawing.Size(227, 161)
        Me.TabPageMTextProperties.TabIndex = 0
        Me.TabPageMTextProperties.Text = "MText Properties"
        Me.TabPageMTextProperties.UseVisualStyleBackColor = True
        '
        'PictureBoxLeaderAnnotative
        '
        Me.PictureBoxLeaderAnnotative.Image = My.Resources.Resources.AnnotativeFont
        Me.PictureBoxLeaderAnnotative.Location = New System.Drawing.Point(210, 21)
        Me.PictureBoxLeaderAnnotative.Name = "PictureBoxLeaderAnnotative"
        Me.PictureBoxLeaderAnnotative.Size = New System.Drawing.Size(14, 14)
        Me.PictureBoxLeaderAnnotative.TabIndex = 17
        Me.PictureBoxLeaderAnnotative.TabStop = False
        '
        'ComboBoxLeaderStyle
        '
        Me.ComboBoxLeaderStyle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxLeaderStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxLeaderStyle.DropDownWidth = 91
        Me.ComboBoxLeaderStyle.FormattingEnabled = True
        Me.ComboBoxLeaderStyle.Location = New System.Drawing.Point(104, 17)
        Me.ComboBoxLeaderStyle.Name = "ComboBoxLeaderStyle"
        Me.ComboBoxLeaderStyle.Size = New System.Drawing.Size(104, 21)
        Me.ComboBoxLeaderStyle.TabIndex = 15
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(23, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Leader Style"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBoxTextAnnotative
        '
        Me.PictureBoxTextAnnotative.Image = My.Resources.Resources.AnnotativeFont
        Me.PictureBoxTextAnnotative.Location = New System.Drawing.Point(210, 48)
        Me.PictureBoxTextAnnotative.Name = "PictureBoxTextAnnotative"
        Me.PictureBoxTextAnnotative.Size = New System.Drawing.Size(14, 14)
        Me.PictureBoxTextAnnotative.TabIndex = 14
        Me.PictureBoxTextAnnotative.TabStop = False
        '
        'TabPageLabelProperties
        '
        Me.TabPageLabelProperties.Controls.Add(Me.GroupBox1)
        Me.TabPageLabelProperties.Controls.Add(Me.GroupBox2)
        Me.TabPageLabelProperties.Location = New System.Drawing.Point(4, 22)
        Me.TabPageLabelProperties.Name = "TabPageLabelProperties"
        Me.TabPageLabelProperties.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageLabelProperties.Size = New System.Drawing.Size(227, 161)
        Me.TabPageLabelProperties.TabIndex = 1
        Me.TabPageLabelProperties.Text = "Label Properties"
        Me.TabPageLabelProperties.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.TextBoxIDPrefix)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(221, 46)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "ID Text - 1st Line"
        '
        'formLabel
        '
        Me.AcceptButton = Me.buttonExitAndSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(241, 226)
        Me.Controls.Add(Me.CheckBoxLabelAllAreas)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.buttonLabelArea)
        Me.Controls.Add(Me.buttonExitAndSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "formLabel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Hatch Area Labels"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageMTextProperties.ResumeLayout(False)
        Me.TabPageMTextProperties.PerformLayout()
        CType(Me.PictureBoxLeaderAnnotative, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxTextAnnotative, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageLabelProperties.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents LabelTextHeight As Label
    Friend WithEvents ComboBoxLayer As ComboBox
    Friend WithEvents ComboBoxTextStyle As ComboBox
    Friend WithEvents TextBoxTextRotation As TextBox
    Friend WithEvents TextBoxTextHeight As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Private WithEvents buttonExitAndSave As Button
    Private WithEvents buttonLabelArea As Button
    Private WithEvents ButtonTextHeight As Button
    Private WithEvents textRotationButton As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents ComboBoxPrecision As ComboBox
    Friend WithEvents TextBoxAreaPrefix As TextBox
    Friend WithEvents TextBoxIDPrefix As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents buttonCancel As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents LabelReadout As Label
    Friend WithEvents ComboBoxReadout As ComboBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPageMTextProperties As TabPage
    Friend WithEvents TabPageLabelProperties As TabPage
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents PictureBoxTextAnnotative As PictureBox
    Friend WithEvents CheckBoxLabelAllAreas As CheckBox
    Friend WithEvents PictureBoxLeaderAnnotative As PictureBox
    Friend WithEvents ComboBoxLeaderStyle As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CheckBoxDrawAreaText As CheckBox
    Friend WithEvents CheckBoxAutoLayer As CheckBox
End Class
End Namespace
