<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.txtBoxLayerDefinitionFile = New System.Windows.Forms.TextBox()
        Me.txtBoxSeedTemplateFile = New System.Windows.Forms.TextBox()
        Me.txtBoxDestinationFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnLayerDefinition = New System.Windows.Forms.Button()
        Me.btnSeedTemplate = New System.Windows.Forms.Button()
        Me.btnDestination = New System.Windows.Forms.Button()
        Me.btnRuleFile = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtBoxRuleFileList = New System.Windows.Forms.TextBox()
        Me.txtStyleTemplate = New System.Windows.Forms.TextBox()
        Me.txtRuleStyleList = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnStyleTemplate = New System.Windows.Forms.Button()
        Me.btnRuleStyleList = New System.Windows.Forms.Button()
        Me.chkBxImportStyles = New System.Windows.Forms.CheckBox()
        Me.btnDWTDestination = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtBoxDWSDestinationFolder = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbUpdate = New System.Windows.Forms.RadioButton()
        Me.rbCreate = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.textBoxCaddLookup = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(383, 237)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 8
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(456, 237)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 9
        Me.Cancel_Button.Text = "Cancel"
        '
        'txtBoxLayerDefinitionFile
        '
        Me.txtBoxLayerDefinitionFile.Location = New System.Drawing.Point(117, 225)
        Me.txtBoxLayerDefinitionFile.Name = "txtBoxLayerDefinitionFile"
        Me.txtBoxLayerDefinitionFile.Size = New System.Drawing.Size(267, 20)
        Me.txtBoxLayerDefinitionFile.TabIndex = 0
        Me.txtBoxLayerDefinitionFile.Visible = False
        '
        'txtBoxSeedTemplateFile
        '
        Me.txtBoxSeedTemplateFile.Location = New System.Drawing.Point(170, 70)
        Me.txtBoxSeedTemplateFile.Name = "txtBoxSeedTemplateFile"
        Me.txtBoxSeedTemplateFile.Size = New System.Drawing.Size(317, 20)
        Me.txtBoxSeedTemplateFile.TabIndex = 2
        '
        'txtBoxDestinationFolder
        '
        Me.txtBoxDestinationFolder.Location = New System.Drawing.Point(170, 100)
        Me.txtBoxDestinationFolder.Name = "txtBoxDestinationFolder"
        Me.txtBoxDestinationFolder.Size = New System.Drawing.Size(317, 20)
        Me.txtBoxDestinationFolder.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 228)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Layer Definition File"
        Me.Label1.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 78)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Template File"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 107)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(121, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "DWT Destination Folder"
        '
        'btnLayerDefinition
        '
        Me.btnLayerDefinition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLayerDefinition.Location = New System.Drawing.Point(317, 223)
        Me.btnLayerDefinition.Name = "btnLayerDefinition"
        Me.btnLayerDefinition.Size = New System.Drawing.Size(30, 23)
        Me.btnLayerDefinition.TabIndex = 1
        Me.btnLayerDefinition.Text = "..."
        Me.btnLayerDefinition.UseVisualStyleBackColor = True
        Me.btnLayerDefinition.Visible = False
        '
        'btnSeedTemplate
        '
        Me.btnSeedTemplate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeedTemplate.Location = New System.Drawing.Point(493, 68)
        Me.btnSeedTemplate.Name = "btnSeedTemplate"
        Me.btnSeedTemplate.Size = New System.Drawing.Size(30, 23)
        Me.btnSeedTemplate.TabIndex = 3
        Me.btnSeedTemplate.Text = "..."
        Me.btnSeedTemplate.UseVisualStyleBackColor = True
        '
        'btnDestination
        '
        Me.btnDestination.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDestination.Location = New System.Drawing.Point(493, 97)
        Me.btnDestination.Name = "btnDestination"
        Me.btnDestination.Size = New System.Drawing.Size(30, 23)
        Me.btnDestination.TabIndex = 5
        Me.btnDestination.Text = "..."
        Me.btnDestination.UseVisualStyleBackColor = True
        '
        'btnRuleFile
        '
        Me.btnRuleFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRuleFile.Location = New System.Drawing.Point(493, 14)
        Me.btnRuleFile.Name = "btnRuleFile"
        Me.btnRuleFile.Size = New System.Drawing.Size(30, 23)
        Me.btnRuleFile.TabIndex = 1
        Me.btnRuleFile.Text = "..."
        Me.btnRuleFile.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "CADDStandards.xml"
        '
        'txtBoxRuleFileList
        '
        Me.txtBoxRuleFileList.Location = New System.Drawing.Point(170, 16)
        Me.txtBoxRuleFileList.Name = "txtBoxRuleFileList"
        Me.txtBoxRuleFileList.Size = New System.Drawing.Size(317, 20)
        Me.txtBoxRuleFileList.TabIndex = 0
        '
        'txtStyleTemplate
        '
        Me.txtStyleTemplate.Location = New System.Drawing.Point(121, 296)
        Me.txtStyleTemplate.Name = "txtStyleTemplate"
        Me.txtStyleTemplate.Size = New System.Drawing.Size(267, 20)
        Me.txtStyleTemplate.TabIndex = 12
        Me.txtStyleTemplate.Visible = False
        '
        'txtRuleStyleList
        '
        Me.txtRuleStyleList.Location = New System.Drawing.Point(117, 225)
        Me.txtRuleStyleList.Name = "txtRuleStyleList"
        Me.txtRuleStyleList.Size = New System.Drawing.Size(267, 20)
        Me.txtRuleStyleList.TabIndex = 13
        Me.txtRuleStyleList.Visible = False
        Me.txtRuleStyleList.WordWrap = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 299)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 13)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Style Template"
        Me.Label5.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 228)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(76, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Rule/Style List"
        Me.Label6.Visible = False
        '
        'btnStyleTemplate
        '
        Me.btnStyleTemplate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStyleTemplate.Location = New System.Drawing.Point(394, 293)
        Me.btnStyleTemplate.Name = "btnStyleTemplate"
        Me.btnStyleTemplate.Size = New System.Drawing.Size(30, 23)
        Me.btnStyleTemplate.TabIndex = 16
        Me.btnStyleTemplate.Text = "..."
        Me.btnStyleTemplate.UseVisualStyleBackColor = True
        Me.btnStyleTemplate.Visible = False
        '
        'btnRuleStyleList
        '
        Me.btnRuleStyleList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRuleStyleList.Location = New System.Drawing.Point(335, 222)
        Me.btnRuleStyleList.Name = "btnRuleStyleList"
        Me.btnRuleStyleList.Size = New System.Drawing.Size(30, 23)
        Me.btnRuleStyleList.TabIndex = 17
        Me.btnRuleStyleList.Text = "..."
        Me.btnRuleStyleList.UseVisualStyleBackColor = True
        Me.btnRuleStyleList.Visible = False
        '
        'chkBxImportStyles
        '
        Me.chkBxImportStyles.AutoSize = True
        Me.chkBxImportStyles.Location = New System.Drawing.Point(19, 283)
        Me.chkBxImportStyles.Name = "chkBxImportStyles"
        Me.chkBxImportStyles.Size = New System.Drawing.Size(92, 17)
        Me.chkBxImportStyles.TabIndex = 18
        Me.chkBxImportStyles.Text = "Import Styles?"
        Me.chkBxImportStyles.UseVisualStyleBackColor = True
        Me.chkBxImportStyles.Visible = False
        '
        'btnDWTDestination
        '
        Me.btnDWTDestination.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDWTDestination.Location = New System.Drawing.Point(493, 123)
        Me.btnDWTDestination.Name = "btnDWTDestination"
        Me.btnDWTDestination.Size = New System.Drawing.Size(30, 23)
        Me.btnDWTDestination.TabIndex = 7
        Me.btnDWTDestination.Text = "..."
        Me.btnDWTDestination.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 133)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(121, 13)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "DWS Destination Folder"
        '
        'txtBoxDWSDestinationFolder
        '
        Me.txtBoxDWSDestinationFolder.Location = New System.Drawing.Point(170, 126)
        Me.txtBoxDWSDestinationFolder.Name = "txtBoxDWSDestinationFolder"
        Me.txtBoxDWSDestinationFolder.Size = New System.Drawing.Size(317, 20)
        Me.txtBoxDWSDestinationFolder.TabIndex = 6
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbUpdate)
        Me.GroupBox1.Controls.Add(Me.rbCreate)
        Me.GroupBox1.Location = New System.Drawing.Point(17, 162)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(348, 74)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'rbUpdate
        '
        Me.rbUpdate.AutoSize = True
        Me.rbUpdate.Checked = True
        Me.rbUpdate.Location = New System.Drawing.Point(6, 40)
        Me.rbUpdate.Name = "rbUpdate"
        Me.rbUpdate.Size = New System.Drawing.Size(112, 17)
        Me.rbUpdate.TabIndex = 1
        Me.rbUpdate.TabStop = True
        Me.rbUpdate.Text = "Update Templates"
        Me.rbUpdate.UseVisualStyleBackColor = True
        '
        'rbCreate
        '
        Me.rbCreate.AutoSize = True
        Me.rbCreate.Location = New System.Drawing.Point(7, 20)
        Me.rbCreate.Name = "rbCreate"
        Me.rbCreate.Size = New System.Drawing.Size(108, 17)
        Me.rbCreate.TabIndex = 0
        Me.rbCreate.TabStop = True
        Me.rbCreate.Text = "Create Templates"
        Me.rbCreate.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(493, 40)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(30, 23)
        Me.Button1.TabIndex = 22
        Me.Button1.Text = "..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 50)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(139, 13)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "CADDStandardsLookup.xml"
        '
        'textBoxCaddLookup
        '
        Me.textBoxCaddLookup.Location = New System.Drawing.Point(170, 42)
        Me.textBoxCaddLookup.Name = "textBoxCaddLookup"
        Me.textBoxCaddLookup.Size = New System.Drawing.Size(317, 20)
        Me.textBoxCaddLookup.TabIndex = 21
        '
        'frmMain
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(541, 273)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.textBoxCaddLookup)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnDWTDestination)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtBoxDWSDestinationFolder)
        Me.Controls.Add(Me.chkBxImportStyles)
        Me.Controls.Add(Me.btnRuleStyleList)
        Me.Controls.Add(Me.btnStyleTemplate)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtRuleStyleList)
        Me.Controls.Add(Me.txtStyleTemplate)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.btnRuleFile)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtBoxRuleFileList)
        Me.Controls.Add(Me.btnDestination)
        Me.Controls.Add(Me.btnSeedTemplate)
        Me.Controls.Add(Me.btnLayerDefinition)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtBoxDestinationFolder)
        Me.Controls.Add(Me.txtBoxSeedTemplateFile)
        Me.Controls.Add(Me.txtBoxLayerDefinitionFile)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Autocad Template Generator v1.0"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents txtBoxLayerDefinitionFile As TextBox
    Friend WithEvents txtBoxSeedTemplateFile As TextBox
    Friend WithEvents txtBoxDestinationFolder As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents btnLayerDefinition As Button
    Friend WithEvents btnSeedTemplate As Button
    Friend WithEvents btnDestination As Button
    Friend WithEvents btnRuleFile As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents txtBoxRuleFileList As TextBox
    Friend WithEvents txtStyleTemplate As TextBox
    Friend WithEvents txtRuleStyleList As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents btnStyleTemplate As Button
    Friend WithEvents btnRuleStyleList As Button
    Friend WithEvents chkBxImportStyles As CheckBox
    Friend WithEvents btnDWTDestination As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents txtBoxDWSDestinationFolder As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents rbUpdate As RadioButton
    Friend WithEvents rbCreate As RadioButton
    Friend WithEvents Button1 As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents textBoxCaddLookup As TextBox
End Class
