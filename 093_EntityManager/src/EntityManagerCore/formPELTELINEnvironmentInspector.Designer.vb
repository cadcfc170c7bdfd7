Namespace EntityManagerCore
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formPELTELINEnvironmentInspector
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
        groupBox4 = New GroupBox()
        txtGSCommandString = New TextBox()
        label12 = New Label()
        label11 = New Label()
        txtGSLibDirectory = New TextBox()
        label10 = New Label()
        txtGSTempDirectory = New TextBox()
        label9 = New Label()
        txtGhostScriptDirectory = New TextBox()
        groupBox1 = New GroupBox()
        txtProgId = New TextBox()
        label16 = New Label()
        txtProjectsDirectoryReg = New TextBox()
        txtCADDPlatform = New TextBox()
        txtAcadLocation = New TextBox()
        Label26 = New Label()
        label17 = New Label()
        label1 = New Label()
        txtLocalDirectoryReg = New TextBox()
        label18 = New Label()
        txtServerDirectoryReg = New TextBox()
        label19 = New Label()
        groupBox5 = New GroupBox()
        txtMediaName = New TextBox()
        label23 = New Label()
        txtPlotDeviceName = New TextBox()
        label22 = New Label()
        txtAutoCADProfileName = New TextBox()
        Label13 = New Label()
        txtCivil3DProfileName = New TextBox()
        label21 = New Label()
        txtReleaseVersion = New TextBox()
        label20 = New Label()
        groupBox3 = New GroupBox()
        label25 = New Label()
        txtSupportDirectory = New TextBox()
        label24 = New Label()
        txtTemplatesDirectory = New TextBox()
        label15 = New Label()
        txtDataDirectory = New TextBox()
        label14 = New Label()
        txtPlotDirectory = New TextBox()
        label3 = New Label()
        txtProfileDirectory = New TextBox()
        label2 = New Label()
        txtProjectTemplateDirectory = New TextBox()
        txtAppsDirectory = New TextBox()
        label8 = New Label()
        txtAppsUtlDirectory = New TextBox()
        label7 = New Label()
        groupBox2 = New GroupBox()
        txtProjectsDirectory = New TextBox()
        label4 = New Label()
        txtLocalDirectory = New TextBox()
        label6 = New Label()
        txtServerDirectory = New TextBox()
        label5 = New Label()
        groupBox4.SuspendLayout()
        groupBox1.SuspendLayout()
        groupBox5.SuspendLayout()
        groupBox3.SuspendLayout()
        groupBox2.SuspendLayout()
        SuspendLayout()
        ' 
        ' groupBox4
        ' 
        groupBox4.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        groupBox4.Controls.Add(txtGSCommandString)
        groupBox4.Controls.Add(label12)
        groupBox4.Controls.Add(label11)
        groupBox4.Controls.Add(txtGSLibDirectory)
        groupBox4.Controls.Add(label10)
        groupBox4.Controls.Add(txtGSTempDirectory)
        groupBox4.Controls.Add(label9)
        groupBox4.Controls.Add(txtGhostScriptDirectory)
        groupBox4.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        groupBox4.Location = New Point(2, 706)
        groupBox4.Name = "groupBox4"
        groupBox4.Size = New Size(479, 128)
        groupBox4.TabIndex = 43
        groupBox4.TabStop = False
        groupBox4.Text = "GhostScript Variables"
        ' 
        ' txtGSCommandString
        ' 
        txtGSCommandString.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtGSCommandString.Enabled = False
        txtGSCommandString.Location = New Point(146, 45)
        txtGSCommandString.Name = "txtGSCommandString"
        txtGSCommandString.Size = New Size(326, 20)
        txtGSCommandString.TabIndex = 2
        ' 
        ' label12
        ' 
        label12.AutoSize = True
        label12.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label12.Location = New Point(35, 48)
        label12.Name = "label12"
        label12.Size = New Size(105, 13)
        label12.TabIndex = 12
        label12.Text = "GS Command String:"
        ' 
        ' label11
        ' 
        label11.AutoSize = True
        label11.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label11.Location = New Point(53, 74)
        label11.Name = "label11"
        label11.Size = New Size(87, 13)
        label11.TabIndex = 14
        label11.Text = "GS Lib Directory:"
        ' 
        ' txtGSLibDirectory
        ' 
        txtGSLibDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtGSLibDirectory.Enabled = False
        txtGSLibDirectory.Location = New Point(146, 71)
        txtGSLibDirectory.Name = "txtGSLibDirectory"
        txtGSLibDirectory.Size = New Size(326, 20)
        txtGSLibDirectory.TabIndex = 3
        ' 
        ' label10
        ' 
        label10.AutoSize = True
        label10.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label10.Location = New Point(40, 100)
        label10.Name = "label10"
        label10.Size = New Size(100, 13)
        label10.TabIndex = 16
        label10.Text = "GS Temp Directory:"
        ' 
        ' txtGSTempDirectory
        ' 
        txtGSTempDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtGSTempDirectory.Enabled = False
        txtGSTempDirectory.Location = New Point(146, 97)
        txtGSTempDirectory.Name = "txtGSTempDirectory"
        txtGSTempDirectory.Size = New Size(326, 20)
        txtGSTempDirectory.TabIndex = 4
        ' 
        ' label9
        ' 
        label9.AutoSize = True
        label9.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label9.Location = New Point(31, 22)
        label9.Name = "label9"
        label9.Size = New Size(110, 13)
        label9.TabIndex = 18
        label9.Text = "GhostScript Directory:"
        ' 
        ' txtGhostScriptDirectory
        ' 
        txtGhostScriptDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtGhostScriptDirectory.Enabled = False
        txtGhostScriptDirectory.Location = New Point(146, 19)
        txtGhostScriptDirectory.Name = "txtGhostScriptDirectory"
        txtGhostScriptDirectory.Size = New Size(326, 20)
        txtGhostScriptDirectory.TabIndex = 1
        ' 
        ' groupBox1
        ' 
        groupBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        groupBox1.Controls.Add(txtProgId)
        groupBox1.Controls.Add(label16)
        groupBox1.Controls.Add(txtProjectsDirectoryReg)
        groupBox1.Controls.Add(txtCADDPlatform)
        groupBox1.Controls.Add(txtAcadLocation)
        groupBox1.Controls.Add(Label26)
        groupBox1.Controls.Add(label17)
        groupBox1.Controls.Add(label1)
        groupBox1.Controls.Add(txtLocalDirectoryReg)
        groupBox1.Controls.Add(label18)
        groupBox1.Controls.Add(txtServerDirectoryReg)
        groupBox1.Controls.Add(label19)
        groupBox1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        groupBox1.Location = New Point(2, 169)
        groupBox1.Name = "groupBox1"
        groupBox1.Size = New Size(479, 183)
        groupBox1.TabIndex = 40
        groupBox1.TabStop = False
        groupBox1.Text = "Registry Variables"
        ' 
        ' txtProgId
        ' 
        txtProgId.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtProgId.Enabled = False
        txtProgId.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtProgId.Location = New Point(146, 71)
        txtProgId.Name = "txtProgId"
        txtProgId.Size = New Size(326, 20)
        txtProgId.TabIndex = 2
        ' 
        ' label16
        ' 
        label16.AutoSize = True
        label16.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label16.Location = New Point(99, 75)
        label16.Name = "label16"
        label16.Size = New Size(41, 13)
        label16.TabIndex = 12
        label16.Text = "ProgId:"
        ' 
        ' txtProjectsDirectoryReg
        ' 
        txtProjectsDirectoryReg.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtProjectsDirectoryReg.Enabled = False
        txtProjectsDirectoryReg.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtProjectsDirectoryReg.Location = New Point(146, 123)
        txtProjectsDirectoryReg.Name = "txtProjectsDirectoryReg"
        txtProjectsDirectoryReg.Size = New Size(326, 20)
        txtProjectsDirectoryReg.TabIndex = 4
        ' 
        ' txtCADDPlatform
        ' 
        txtCADDPlatform.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtCADDPlatform.Enabled = False
        txtCADDPlatform.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtCADDPlatform.Location = New Point(146, 19)
        txtCADDPlatform.Name = "txtCADDPlatform"
        txtCADDPlatform.Size = New Size(326, 20)
        txtCADDPlatform.TabIndex = 1
        ' 
        ' txtAcadLocation
        ' 
        txtAcadLocation.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtAcadLocation.Enabled = False
        txtAcadLocation.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtAcadLocation.Location = New Point(146, 45)
        txtAcadLocation.Name = "txtAcadLocation"
        txtAcadLocation.Size = New Size(326, 20)
        txtAcadLocation.TabIndex = 1
        ' 
        ' Label26
        ' 
        Label26.AutoSize = True
        Label26.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Label26.Location = New Point(56, 22)
        Label26.Name = "Label26"
        Label26.Size = New Size(84, 13)
        Label26.TabIndex = 0
        Label26.Text = "CADD  Platform:"
        ' 
        ' label17
        ' 
        label17.AutoSize = True
        label17.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label17.Location = New Point(59, 101)
        label17.Name = "label17"
        label17.Size = New Size(81, 13)
        label17.TabIndex = 4
        label17.Text = "Local Directory:"
        ' 
        ' label1
        ' 
        label1.AutoSize = True
        label1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label1.Location = New Point(36, 49)
        label1.Name = "label1"
        label1.Size = New Size(104, 13)
        label1.TabIndex = 0
        label1.Text = "Installation Location:"
        ' 
        ' txtLocalDirectoryReg
        ' 
        txtLocalDirectoryReg.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtLocalDirectoryReg.Enabled = False
        txtLocalDirectoryReg.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtLocalDirectoryReg.Location = New Point(146, 97)
        txtLocalDirectoryReg.Name = "txtLocalDirectoryReg"
        txtLocalDirectoryReg.Size = New Size(326, 20)
        txtLocalDirectoryReg.TabIndex = 3
        ' 
        ' label18
        ' 
        label18.AutoSize = True
        label18.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label18.Location = New Point(54, 153)
        label18.Name = "label18"
        label18.Size = New Size(86, 13)
        label18.TabIndex = 8
        label18.Text = "Server Directory:"
        ' 
        ' txtServerDirectoryReg
        ' 
        txtServerDirectoryReg.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtServerDirectoryReg.Enabled = False
        txtServerDirectoryReg.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtServerDirectoryReg.Location = New Point(146, 149)
        txtServerDirectoryReg.Name = "txtServerDirectoryReg"
        txtServerDirectoryReg.Size = New Size(326, 20)
        txtServerDirectoryReg.TabIndex = 5
        ' 
        ' label19
        ' 
        label19.AutoSize = True
        label19.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label19.Location = New Point(47, 127)
        label19.Name = "label19"
        label19.Size = New Size(93, 13)
        label19.TabIndex = 10
        label19.Text = "Projects Directory:"
        ' 
        ' groupBox5
        ' 
        groupBox5.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        groupBox5.Controls.Add(txtMediaName)
        groupBox5.Controls.Add(label23)
        groupBox5.Controls.Add(txtPlotDeviceName)
        groupBox5.Controls.Add(label22)
        groupBox5.Controls.Add(txtAutoCADProfileName)
        groupBox5.Controls.Add(Label13)
        groupBox5.Controls.Add(txtCivil3DProfileName)
        groupBox5.Controls.Add(label21)
        groupBox5.Controls.Add(txtReleaseVersion)
        groupBox5.Controls.Add(label20)
        groupBox5.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        groupBox5.Location = New Point(2, 1)
        groupBox5.Name = "groupBox5"
        groupBox5.Size = New Size(478, 162)
        groupBox5.TabIndex = 39
        groupBox5.TabStop = False
        groupBox5.Text = "Constants"
        ' 
        ' txtMediaName
        ' 
        txtMediaName.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtMediaName.Enabled = False
        txtMediaName.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtMediaName.Location = New Point(146, 125)
        txtMediaName.Name = "txtMediaName"
        txtMediaName.Size = New Size(326, 20)
        txtMediaName.TabIndex = 4
        ' 
        ' label23
        ' 
        label23.AutoSize = True
        label23.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label23.Location = New Point(70, 130)
        label23.Name = "label23"
        label23.Size = New Size(70, 13)
        label23.TabIndex = 20
        label23.Text = "Media Name:"
        ' 
        ' txtPlotDeviceName
        ' 
        txtPlotDeviceName.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtPlotDeviceName.Enabled = False
        txtPlotDeviceName.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtPlotDeviceName.Location = New Point(146, 98)
        txtPlotDeviceName.Name = "txtPlotDeviceName"
        txtPlotDeviceName.Size = New Size(326, 20)
        txtPlotDeviceName.TabIndex = 3
        ' 
        ' label22
        ' 
        label22.AutoSize = True
        label22.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label22.Location = New Point(44, 103)
        label22.Name = "label22"
        label22.Size = New Size(96, 13)
        label22.TabIndex = 18
        label22.Text = "Plot Device Name:"
        ' 
        ' txtAutoCADProfileName
        ' 
        txtAutoCADProfileName.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtAutoCADProfileName.Enabled = False
        txtAutoCADProfileName.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtAutoCADProfileName.Location = New Point(146, 72)
        txtAutoCADProfileName.Name = "txtAutoCADProfileName"
        txtAutoCADProfileName.Size = New Size(326, 20)
        txtAutoCADProfileName.TabIndex = 2
        ' 
        ' Label13
        ' 
        Label13.AutoSize = True
        Label13.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Label13.Location = New Point(23, 77)
        Label13.Name = "Label13"
        Label13.Size = New Size(117, 13)
        Label13.TabIndex = 16
        Label13.Text = "AutoCAD Profile Name:"
        ' 
        ' txtCivil3DProfileName
        ' 
        txtCivil3DProfileName.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtCivil3DProfileName.Enabled = False
        txtCivil3DProfileName.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtCivil3DProfileName.Location = New Point(146, 46)
        txtCivil3DProfileName.Name = "txtCivil3DProfileName"
        txtCivil3DProfileName.Size = New Size(326, 20)
        txtCivil3DProfileName.TabIndex = 2
        ' 
        ' label21
        ' 
        label21.AutoSize = True
        label21.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label21.Location = New Point(31, 51)
        label21.Name = "label21"
        label21.Size = New Size(109, 13)
        label21.TabIndex = 16
        label21.Text = "Civil 3D Profile Name:"
        ' 
        ' txtReleaseVersion
        ' 
        txtReleaseVersion.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtReleaseVersion.Enabled = False
        txtReleaseVersion.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtReleaseVersion.Location = New Point(146, 19)
        txtReleaseVersion.Name = "txtReleaseVersion"
        txtReleaseVersion.Size = New Size(326, 20)
        txtReleaseVersion.TabIndex = 1
        ' 
        ' label20
        ' 
        label20.AutoSize = True
        label20.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label20.Location = New Point(53, 24)
        label20.Name = "label20"
        label20.Size = New Size(87, 13)
        label20.TabIndex = 14
        label20.Text = "Release Version:"
        ' 
        ' groupBox3
        ' 
        groupBox3.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        groupBox3.Controls.Add(label25)
        groupBox3.Controls.Add(txtSupportDirectory)
        groupBox3.Controls.Add(label24)
        groupBox3.Controls.Add(txtTemplatesDirectory)
        groupBox3.Controls.Add(label15)
        groupBox3.Controls.Add(txtDataDirectory)
        groupBox3.Controls.Add(label14)
        groupBox3.Controls.Add(txtPlotDirectory)
        groupBox3.Controls.Add(label3)
        groupBox3.Controls.Add(txtProfileDirectory)
        groupBox3.Controls.Add(label2)
        groupBox3.Controls.Add(txtProjectTemplateDirectory)
        groupBox3.Controls.Add(txtAppsDirectory)
        groupBox3.Controls.Add(label8)
        groupBox3.Controls.Add(txtAppsUtlDirectory)
        groupBox3.Controls.Add(label7)
        groupBox3.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        groupBox3.Location = New Point(2, 467)
        groupBox3.Name = "groupBox3"
        groupBox3.Size = New Size(479, 233)
        groupBox3.TabIndex = 42
        groupBox3.TabStop = False
        groupBox3.Text = "Directory Variables"
        ' 
        ' label25
        ' 
        label25.AutoSize = True
        label25.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label25.Location = New Point(48, 152)
        label25.Name = "label25"
        label25.Size = New Size(92, 13)
        label25.TabIndex = 34
        label25.Text = "Support Directory:"
        ' 
        ' txtSupportDirectory
        ' 
        txtSupportDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtSupportDirectory.Enabled = False
        txtSupportDirectory.Location = New Point(146, 149)
        txtSupportDirectory.Name = "txtSupportDirectory"
        txtSupportDirectory.Size = New Size(326, 20)
        txtSupportDirectory.TabIndex = 6
        ' 
        ' label24
        ' 
        label24.AutoSize = True
        label24.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label24.Location = New Point(36, 100)
        label24.Name = "label24"
        label24.Size = New Size(104, 13)
        label24.TabIndex = 32
        label24.Text = "Templates Directory:"
        ' 
        ' txtTemplatesDirectory
        ' 
        txtTemplatesDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtTemplatesDirectory.Enabled = False
        txtTemplatesDirectory.Location = New Point(146, 97)
        txtTemplatesDirectory.Name = "txtTemplatesDirectory"
        txtTemplatesDirectory.Size = New Size(326, 20)
        txtTemplatesDirectory.TabIndex = 4
        ' 
        ' label15
        ' 
        label15.AutoSize = True
        label15.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label15.Location = New Point(62, 74)
        label15.Name = "label15"
        label15.Size = New Size(78, 13)
        label15.TabIndex = 30
        label15.Text = "Data Directory:"
        ' 
        ' txtDataDirectory
        ' 
        txtDataDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtDataDirectory.Enabled = False
        txtDataDirectory.Location = New Point(146, 71)
        txtDataDirectory.Name = "txtDataDirectory"
        txtDataDirectory.Size = New Size(326, 20)
        txtDataDirectory.TabIndex = 3
        ' 
        ' label14
        ' 
        label14.AutoSize = True
        label14.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label14.Location = New Point(67, 204)
        label14.Name = "label14"
        label14.Size = New Size(73, 13)
        label14.TabIndex = 28
        label14.Text = "Plot Directory:"
        ' 
        ' txtPlotDirectory
        ' 
        txtPlotDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtPlotDirectory.Enabled = False
        txtPlotDirectory.Location = New Point(146, 201)
        txtPlotDirectory.Name = "txtPlotDirectory"
        txtPlotDirectory.Size = New Size(326, 20)
        txtPlotDirectory.TabIndex = 8
        ' 
        ' label3
        ' 
        label3.AutoSize = True
        label3.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label3.Location = New Point(56, 178)
        label3.Name = "label3"
        label3.Size = New Size(84, 13)
        label3.TabIndex = 26
        label3.Text = "Profile Directory:"
        ' 
        ' txtProfileDirectory
        ' 
        txtProfileDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtProfileDirectory.Enabled = False
        txtProfileDirectory.Location = New Point(146, 175)
        txtProfileDirectory.Name = "txtProfileDirectory"
        txtProfileDirectory.Size = New Size(326, 20)
        txtProfileDirectory.TabIndex = 7
        ' 
        ' label2
        ' 
        label2.AutoSize = True
        label2.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label2.Location = New Point(5, 126)
        label2.Name = "label2"
        label2.Size = New Size(135, 13)
        label2.TabIndex = 24
        label2.Text = "Project Template Directory:"
        ' 
        ' txtProjectTemplateDirectory
        ' 
        txtProjectTemplateDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtProjectTemplateDirectory.Enabled = False
        txtProjectTemplateDirectory.Location = New Point(146, 123)
        txtProjectTemplateDirectory.Name = "txtProjectTemplateDirectory"
        txtProjectTemplateDirectory.Size = New Size(326, 20)
        txtProjectTemplateDirectory.TabIndex = 5
        ' 
        ' txtAppsDirectory
        ' 
        txtAppsDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtAppsDirectory.Enabled = False
        txtAppsDirectory.Location = New Point(146, 19)
        txtAppsDirectory.Name = "txtAppsDirectory"
        txtAppsDirectory.Size = New Size(326, 20)
        txtAppsDirectory.TabIndex = 1
        ' 
        ' label8
        ' 
        label8.AutoSize = True
        label8.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label8.Location = New Point(45, 48)
        label8.Name = "label8"
        label8.Size = New Size(95, 13)
        label8.TabIndex = 20
        label8.Text = "Apps Utl Directory:"
        ' 
        ' txtAppsUtlDirectory
        ' 
        txtAppsUtlDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtAppsUtlDirectory.Enabled = False
        txtAppsUtlDirectory.Location = New Point(146, 45)
        txtAppsUtlDirectory.Name = "txtAppsUtlDirectory"
        txtAppsUtlDirectory.Size = New Size(326, 20)
        txtAppsUtlDirectory.TabIndex = 2
        ' 
        ' label7
        ' 
        label7.AutoSize = True
        label7.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label7.Location = New Point(61, 22)
        label7.Name = "label7"
        label7.Size = New Size(79, 13)
        label7.TabIndex = 22
        label7.Text = "Apps Directory:"
        ' 
        ' groupBox2
        ' 
        groupBox2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        groupBox2.Controls.Add(txtProjectsDirectory)
        groupBox2.Controls.Add(label4)
        groupBox2.Controls.Add(txtLocalDirectory)
        groupBox2.Controls.Add(label6)
        groupBox2.Controls.Add(txtServerDirectory)
        groupBox2.Controls.Add(label5)
        groupBox2.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        groupBox2.Location = New Point(2, 358)
        groupBox2.Name = "groupBox2"
        groupBox2.Size = New Size(479, 103)
        groupBox2.TabIndex = 41
        groupBox2.TabStop = False
        groupBox2.Text = "Environment Variables"
        ' 
        ' txtProjectsDirectory
        ' 
        txtProjectsDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtProjectsDirectory.Enabled = False
        txtProjectsDirectory.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtProjectsDirectory.Location = New Point(146, 45)
        txtProjectsDirectory.Name = "txtProjectsDirectory"
        txtProjectsDirectory.Size = New Size(326, 20)
        txtProjectsDirectory.TabIndex = 2
        ' 
        ' label4
        ' 
        label4.AutoSize = True
        label4.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label4.Location = New Point(59, 22)
        label4.Name = "label4"
        label4.Size = New Size(81, 13)
        label4.TabIndex = 4
        label4.Text = "Local Directory:"
        ' 
        ' txtLocalDirectory
        ' 
        txtLocalDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtLocalDirectory.Enabled = False
        txtLocalDirectory.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtLocalDirectory.Location = New Point(146, 19)
        txtLocalDirectory.Name = "txtLocalDirectory"
        txtLocalDirectory.Size = New Size(326, 20)
        txtLocalDirectory.TabIndex = 1
        ' 
        ' label6
        ' 
        label6.AutoSize = True
        label6.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label6.Location = New Point(54, 74)
        label6.Name = "label6"
        label6.Size = New Size(86, 13)
        label6.TabIndex = 8
        label6.Text = "Server Directory:"
        ' 
        ' txtServerDirectory
        ' 
        txtServerDirectory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtServerDirectory.Enabled = False
        txtServerDirectory.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtServerDirectory.Location = New Point(146, 71)
        txtServerDirectory.Name = "txtServerDirectory"
        txtServerDirectory.Size = New Size(326, 20)
        txtServerDirectory.TabIndex = 3
        ' 
        ' label5
        ' 
        label5.AutoSize = True
        label5.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        label5.Location = New Point(47, 48)
        label5.Name = "label5"
        label5.Size = New Size(93, 13)
        label5.TabIndex = 10
        label5.Text = "Projects Directory:"
        ' 
        ' formPELTELINEnvironmentInspector
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        AutoScroll = True
        ClientSize = New Size(544, 461)
        Controls.Add(groupBox4)
        Controls.Add(groupBox1)
        Controls.Add(groupBox5)
        Controls.Add(groupBox3)
        Controls.Add(groupBox2)
        FormBorderStyle = FormBorderStyle.SizableToolWindow
        MaximizeBox = False
        MinimizeBox = False
        MinimumSize = New Size(560, 500)
        Name = "formPELTELINEnvironmentInspector"
        ShowIcon = False
        ShowInTaskbar = False
        Text = "PELTELIN Environment Inspector"
        groupBox4.ResumeLayout(False)
        groupBox4.PerformLayout()
        groupBox1.ResumeLayout(False)
        groupBox1.PerformLayout()
        groupBox5.ResumeLayout(False)
        groupBox5.PerformLayout()
        groupBox3.ResumeLayout(False)
        groupBox3.PerformLayout()
        groupBox2.ResumeLayout(False)
        groupBox2.PerformLayout()
        ResumeLayout(False)
    End Sub

#Region "Controls"

  Private WithEvents groupBox4 As Global.System.Windows.Forms.GroupBox
  Private WithEvents txtGSCommandString As Global.System.Windows.Forms.TextBox
  Private WithEvents label12 As Global.System.Windows.Forms.Label
  Private WithEvents label11 As Global.System.Windows.Forms.Label
  Private WithEvents txtGSLibDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label10 As Global.System.Windows.Forms.Label
  Private WithEvents txtGSTempDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label9 As Global.System.Windows.Forms.Label
  Private WithEvents txtGhostScriptDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents groupBox1 As Global.System.Windows.Forms.GroupBox
  Private WithEvents txtProgId As Global.System.Windows.Forms.TextBox
  Private WithEvents label16 As Global.System.Windows.Forms.Label
  Private WithEvents txtProjectsDirectoryReg As Global.System.Windows.Forms.TextBox
  Private WithEvents txtAcadLocation As Global.System.Windows.Forms.TextBox
  Private WithEvents label17 As Global.System.Windows.Forms.Label
  Private WithEvents label1 As Global.System.Windows.Forms.Label
  Private WithEvents txtLocalDirectoryReg As Global.System.Windows.Forms.TextBox
  Private WithEvents label18 As Global.System.Windows.Forms.Label
  Private WithEvents txtServerDirectoryReg As Global.System.Windows.Forms.TextBox
  Private WithEvents label19 As Global.System.Windows.Forms.Label
  Private WithEvents groupBox5 As Global.System.Windows.Forms.GroupBox
  Private WithEvents txtMediaName As Global.System.Windows.Forms.TextBox
  Private WithEvents label23 As Global.System.Windows.Forms.Label
  Private WithEvents txtPlotDeviceName As Global.System.Windows.Forms.TextBox
  Private WithEvents label22 As Global.System.Windows.Forms.Label
  Private WithEvents txtCivil3DProfileName As Global.System.Windows.Forms.TextBox
  Private WithEvents label21 As Global.System.Windows.Forms.Label
  Private WithEvents txtReleaseVersion As Global.System.Windows.Forms.TextBox
  Private WithEvents label20 As Global.System.Windows.Forms.Label
  Private WithEvents groupBox3 As Global.System.Windows.Forms.GroupBox
  Private WithEvents label25 As Global.System.Windows.Forms.Label
  Private WithEvents txtSupportDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label24 As Global.System.Windows.Forms.Label
  Private WithEvents txtTemplatesDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label15 As Global.System.Windows.Forms.Label
  Private WithEvents txtDataDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label14 As Global.System.Windows.Forms.Label
  Private WithEvents txtPlotDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label3 As Global.System.Windows.Forms.Label
  Private WithEvents txtProfileDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label2 As Global.System.Windows.Forms.Label
  Private WithEvents txtProjectTemplateDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents txtAppsDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label8 As Global.System.Windows.Forms.Label
  Private WithEvents txtAppsUtlDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label7 As Global.System.Windows.Forms.Label
  Private WithEvents groupBox2 As Global.System.Windows.Forms.GroupBox
  Private WithEvents txtProjectsDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label4 As Global.System.Windows.Forms.Label
  Private WithEvents txtLocalDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label6 As Global.System.Windows.Forms.Label
  Private WithEvents txtServerDirectory As Global.System.Windows.Forms.TextBox
  Private WithEvents label5 As Global.System.Windows.Forms.Label
  Private WithEvents txtAutoCADProfileName As Global.System.Windows.Forms.TextBox
  Private WithEvents Label13 As Global.System.Windows.Forms.Label
  Private WithEvents txtCADDPlatform As System.Windows.Forms.TextBox
  Private WithEvents Label26 As Windows.Forms.Label

#End Region

End Class
End Namespace
