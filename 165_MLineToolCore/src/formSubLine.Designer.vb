<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formSubLine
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
        Me.textboxName = New System.Windows.Forms.TextBox()
        Me.labelPayItem = New System.Windows.Forms.Label()
        Me.buttonPayItem = New System.Windows.Forms.Button()
        Me.textboxOffset = New System.Windows.Forms.TextBox()
        Me.labelName = New System.Windows.Forms.Label()
        Me.buttonAdd = New System.Windows.Forms.Button()
        Me.labelOffset = New System.Windows.Forms.Label()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.labelLayer = New System.Windows.Forms.Label()
        Me.buttonEdit = New System.Windows.Forms.Button()
        Me.comboBoxLayers = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'textboxName
        '
        Me.textboxName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textboxName.Location = New System.Drawing.Point(54, 17)
        Me.textboxName.Name = "textboxName"
        Me.textboxName.Size = New System.Drawing.Size(164, 20)
        Me.textboxName.TabIndex = 0
        '
        'labelPayItem
        '
        Me.labelPayItem.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelPayItem.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelPayItem.Location = New System.Drawing.Point(12, 51)
        Me.labelPayItem.Name = "labelPayItem"
        Me.labelPayItem.Size = New System.Drawing.Size(175, 43)
        Me.labelPayItem.TabIndex = 1
        Me.labelPayItem.Text = "Pay Item"
        '
        'buttonPayItem
        '
        Me.buttonPayItem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonPayItem.Location = New System.Drawing.Point(193, 51)
        Me.buttonPayItem.Name = "buttonPayItem"
        Me.buttonPayItem.Size = New System.Drawing.Size(25, 25)
        Me.buttonPayItem.TabIndex = 1
        Me.buttonPayItem.Text = "..."
        Me.buttonPayItem.UseVisualStyleBackColor = True
        '
        'textboxOffset
        '
        Me.textboxOffset.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textboxOffset.Location = New System.Drawing.Point(54, 139)
        Me.textboxOffset.Name = "textboxOffset"
        Me.textboxOffset.Size = New System.Drawing.Size(164, 20)
        Me.textboxOffset.TabIndex = 3
        '
        'labelName
        '
        Me.labelName.AutoSize = True
        Me.labelName.Location = New System.Drawing.Point(9, 20)
        Me.labelName.Name = "labelName"
        Me.labelName.Size = New System.Drawing.Size(35, 13)
        Me.labelName.TabIndex = 6
        Me.labelName.Text = "Name"
        '
        'buttonAdd
        '
        Me.buttonAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.buttonAdd.Location = New System.Drawing.Point(25, 178)
        Me.buttonAdd.Name = "buttonAdd"
        Me.buttonAdd.Size = New System.Drawing.Size(56, 23)
        Me.buttonAdd.TabIndex = 4
        Me.buttonAdd.Text = "Add "
        Me.buttonAdd.UseVisualStyleBackColor = True
        '
        'labelOffset
        '
        Me.labelOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelOffset.AutoSize = True
        Me.labelOffset.Location = New System.Drawing.Point(9, 142)
        Me.labelOffset.Name = "labelOffset"
        Me.labelOffset.Size = New System.Drawing.Size(35, 13)
        Me.labelOffset.TabIndex = 8
        Me.labelOffset.Text = "Offset"
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.buttonCancel.Location = New System.Drawing.Point(150, 178)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(56, 23)
        Me.buttonCancel.TabIndex = 6
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'labelLayer
        '
        Me.labelLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelLayer.AutoSize = True
        Me.labelLayer.Location = New System.Drawing.Point(9, 110)
        Me.labelLayer.Name = "labelLayer"
        Me.labelLayer.Size = New System.Drawing.Size(33, 13)
        Me.labelLayer.TabIndex = 10
        Me.labelLayer.Text = "Layer"
        '
        'buttonEdit
        '
        Me.buttonEdit.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.buttonEdit.Location = New System.Drawing.Point(87, 178)
        Me.buttonEdit.Name = "buttonEdit"
        Me.buttonEdit.Size = New System.Drawing.Size(56, 23)
        Me.buttonEdit.TabIndex = 5
        Me.buttonEdit.Text = "Apply"
        Me.buttonEdit.UseVisualStyleBackColor = True
        Me.buttonEdit.Visible = False
        '
        'comboBoxLayers
        '
        Me.comboBoxLayers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboBoxLayers.FormattingEnabled = True
        Me.comboBoxLayers.Location = New System.Drawing.Point(54, 107)
        Me.comboBoxLayers.Name = "comboBoxLayers"
        Me.comboBoxLayers.Size = New System.Drawing.Size(164, 21)
        Me.comboBoxLayers.TabIndex = 2
        '
        'formSubLine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(230, 218)
        Me.Controls.Add(Me.comboBoxLayers)
        Me.Controls.Add(Me.buttonEdit)
        Me.Controls.Add(Me.labelLayer)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.labelOffset)
        Me.Controls.Add(Me.buttonAdd)
        Me.Controls.Add(Me.labelName)
        Me.Controls.Add(Me.textboxOffset)
        Me.Controls.Add(Me.buttonPayItem)
        Me.Controls.Add(Me.labelPayItem)
        Me.Controls.Add(Me.textboxName)
        Me.MinimumSize = New System.Drawing.Size(246, 257)
        Me.Name = "formSubLine"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SubLine"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents textboxName As System.Windows.Forms.TextBox
    Friend WithEvents labelPayItem As System.Windows.Forms.Label
    Friend WithEvents buttonPayItem As System.Windows.Forms.Button
    Friend WithEvents textboxOffset As System.Windows.Forms.TextBox
    Friend WithEvents labelName As System.Windows.Forms.Label
    Friend WithEvents buttonAdd As System.Windows.Forms.Button
    Friend WithEvents labelOffset As System.Windows.Forms.Label
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents labelLayer As System.Windows.Forms.Label
    Friend WithEvents buttonEdit As System.Windows.Forms.Button
    Friend WithEvents comboBoxLayers As System.Windows.Forms.ComboBox

End Class
