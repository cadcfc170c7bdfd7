Namespace EntityManager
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
        Me.groupBox4 = New System.Windows.Forms.GroupBox()
        Me.txtGSCommandString = New System.Windows.Forms.TextBox()
        Me.label12 = New System.Windows.Forms.Label()
        Me.label11 = New System.Windows.Forms.Label()
        Me.txtGSLibDirectory = New System.Windows.Forms.TextBox()
        Me.label10 = New System.Windows.Forms.Label()
        Me.txtGSTempDirectory = New System.Windows.Forms.TextBox()
        Me.label9 = New System.Windows.Forms.Label()
        Me.txtGhostScriptDirectory = New System.Windows.Forms.TextBox()
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtProgId = New System.Windows.Forms.TextBox()
        Me.label16 = New System.Windows.Forms.Label()
        Me.txtProjectsDirectoryReg = New System.Windows.Forms.TextBox()
        Me.txtCADDPlatform = New System.Windows.Forms.TextBox()
        Me.txtAcadLocation = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.label17 = New System.Windows.Forms.Label()
        Me.label1 = New System.Windows.Forms.Label()
        Me.txtLocalDirectoryReg = New System.Windows.Forms.TextBox()
        Me.label18 = New System.Windows.Forms.Label()
        Me.txtServerDirectoryReg = New System.Windows.Forms.TextBox()
        Me.label19 = New System.Windows.Forms.Label()
        Me.groupBox5 = New System.Windows.Forms.GroupBox()
        Me.txtMediaName = New System.Windows.Forms.TextBox()
        Me.label23 = New System.Windows.Forms.Label()
        Me.txtPlotDeviceName = New System.Windows.Forms.TextBox()
        Me.label22 = New System.Windows.Forms.Label()
        Me.txtAutoCADProfileName = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtCivil3DProfileName = New System.Windows.Forms.TextBox()
        Me.label21 = New System.Windows.Forms.Label()
        Me.txtReleaseVersion = New System.Windows.Forms.TextBox()
        Me.label20 = New System.Windows.Forms.Label()
        Me.groupBox3 = New System.Windows.Forms.GroupBox()
        Me.label25 = New System.Windows.Forms.Label()
        Me.txtSupportDirectory = New System.Windows.Forms.TextBox()
        Me.label24 = New System.Windows.Forms.Label()
        Me.txtTemplatesDirectory = New System.Windows.Forms.TextBox()
        Me.label15 = New System.Windows.Forms.Label()
        Me.txtDataDirectory = New System.Windows.Forms.TextBox()
        Me.label14 = New System.Windows.Forms.Label()
        Me.txtPlotDirectory = New System.Windows.Forms.TextBox()
        Me.label3 = New System.Windows.Forms.Label()
        Me.txtProfileDirectory = New System.Windows.Forms.TextBox()
        Me.label2 = New System.Windows.Forms.Label()
        Me.txtProjectTemplateDirectory = New System.Windows.Forms.TextBox()
        Me.txtAppsDirectory = New System.Windows.Forms.TextBox()
        Me.label8 = New System.Windows.Forms.Label()
        Me.txtAppsUtlDirectory = New System.Windows.Forms.TextBox()
        Me.label7 = New System.Windows.Forms.Label()
        Me.groupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtProjectsDirectory = New System.Windows.Forms.TextBox()
        Me.label4 = New System.Windows.Forms.Label()
        Me.txtLocalDirectory = New System.Windows.Forms.TextBox()
        Me.label6 = New System.Windows.Forms.Label()
        Me.txtServerDirectory = New System.Windows.Forms.TextBox()
        Me.label5 = New System.Windows.Forms.Label()
        Me.groupBox4.SuspendLayout()
        Me.groupBox1.SuspendLayout()
        Me.groupBox5.SuspendLayout()
        Me.groupBox3.SuspendLayout()
        Me.groupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBox4
        '
        Me.groupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBox4.Controls.Add(Me.txtGSCommandString)
        Me.groupBox4.Controls.Add(Me.label12)
        Me.groupBox4.Controls.Add(Me.label11)
        Me.groupBox4.Controls.Add(Me.txtGSLibDirectory)
        Me.groupBox4.Controls.Add(Me.label10)
        Me.groupBox4.Controls.Add(Me.txtGSTempDirectory)
        Me.groupBox4.Controls.Add(Me.label9)
        Me.groupBox4.Controls.Add(Me.txtGhostScriptDirectory)
        Me.groupBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBox4.Location = New System.Drawing.Point(2, 706)
        Me.groupBox4.Name = "groupBox4"
        Me.groupBox4.Size = New System.Drawing.Size(462, 128)
        Me.groupBox4.TabIndex = 43
        Me.groupBox4.TabStop = False
        Me.groupBox4.Text = "GhostScript Variables"
        '
        'txtGSCommandString
        '
        Me.txtGSCommandString.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGSCommandString.Enabled = False
        Me.txtGSCommandString.Location = New System.Drawing.Point(146, 45)
        Me.txtGSCommandString.Name = "txtGSCommandString"
        Me.txtGSCommandString.Size = New System.Drawing.Size(309, 20)
        Me.txtGSCommandString.TabIndex = 2
        '
        'label12
        '
        Me.label12.AutoSize = True
        Me.label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label12.Location = New System.Drawing.Point(35, 48)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(105, 13)
        Me.label12.TabIndex = 12
        Me.label12.Text = "GS Command String:"
        '
        'label11
        '
        Me.label11.AutoSize = True
        Me.label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label11.Location = New System.Drawing.Point(53, 74)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(87, 13)
        Me.label11.TabIndex = 14
        Me.label11.Text = "GS Lib Directory:"
        '
        'txtGSLibDirectory
        '
        Me.txtGSLibDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGSLibDirectory.Enabled = False
        Me.txtGSLibDirectory.Location = New System.Drawing.Point(146, 71)
        Me.txtGSLibDirectory.Name = "txtGSLibDirectory"
        Me.txtGSLibDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtGSLibDirectory.TabIndex = 3
        '
        'label10
        '
        Me.label10.AutoSize = True
        Me.label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label10.Location = New System.Drawing.Point(40, 100)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(100, 13)
        Me.label10.TabIndex = 16
        Me.label10.Text = "GS Temp Directory:"
        '
        'txtGSTempDirectory
        '
        Me.txtGSTempDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGSTempDirectory.Enabled = False
        Me.txtGSTempDirectory.Location = New System.Drawing.Point(146, 97)
        Me.txtGSTempDirectory.Name = "txtGSTempDirectory"
        Me.txtGSTempDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtGSTempDirectory.TabIndex = 4
        '
        'label9
        '
        Me.label9.AutoSize = True
        Me.label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label9.Location = New System.Drawing.Point(31, 22)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(110, 13)
        Me.label9.TabIndex = 18
        Me.label9.Text = "GhostScript Directory:"
        '
        'txtGhostScriptDirectory
        '
        Me.txtGhostScriptDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGhostScriptDirectory.Enabled = False
        Me.txtGhostScriptDirectory.Location = New System.Drawing.Point(146, 19)
        Me.txtGhostScriptDirectory.Name = "txtGhostScriptDirectory"
        Me.txtGhostScriptDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtGhostScriptDirectory.TabIndex = 1
        '
        'groupBox1
        '
        Me.groupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBox1.Controls.Add(Me.txtProgId)
        Me.groupBox1.Controls.Add(Me.label16)
        Me.groupBox1.Controls.Add(Me.txtProjectsDirectoryReg)
        Me.groupBox1.Controls.Add(Me.txtCADDPlatform)
        Me.groupBox1.Controls.Add(Me.txtAcadLocation)
        Me.groupBox1.Controls.Add(Me.Label26)
        Me.groupBox1.Controls.Add(Me.label17)
        Me.groupBox1.Controls.Add(Me.label1)
        Me.groupBox1.Controls.Add(Me.txtLocalDirectoryReg)
        Me.groupBox1.Controls.Add(Me.label18)
        Me.groupBox1.Controls.Add(Me.txtServerDirectoryReg)
        Me.groupBox1.Controls.Add(Me.label19)
        Me.groupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBox1.Location = New System.Drawing.Point(2, 169)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(462, 183)
        Me.groupBox1.TabIndex = 40
        Me.groupBox1.TabStop = False
        Me.groupBox1.Text = "Registry Variables"
        '
        'txtProgId
        '
        Me.txtProgId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProgId.Enabled = False
        Me.txtProgId.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProgId.Location = New System.Drawing.Point(146, 71)
        Me.txtProgId.Name = "txtProgId"
        Me.txtProgId.Size = New System.Drawing.Size(309, 20)
        Me.txtProgId.TabIndex = 2
        '
        'label16
        '
        Me.label16.AutoSize = True
        Me.label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label16.Location = New System.Drawing.Point(99, 75)
        Me.label16.Name = "label16"
        Me.label16.Size = New System.Drawing.Size(41, 13)
        Me.label16.TabIndex = 12
        Me.label16.Text = "ProgId:"
        '
        'txtProjectsDirectoryReg
        '
        Me.txtProjectsDirectoryReg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProjectsDirectoryReg.Enabled = False
        Me.txtProjectsDirectoryReg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProjectsDirectoryReg.Location = New System.Drawing.Point(146, 123)
        Me.txtProjectsDirectoryReg.Name = "txtProjectsDirectoryReg"
        Me.txtProjectsDirectoryReg.Size = New System.Drawing.Size(309, 20)
        Me.txtProjectsDirectoryReg.TabIndex = 4
        '
        'txtCADDPlatform
        '
        Me.txtCADDPlatform.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCADDPlatform.Enabled = False
        Me.txtCADDPlatform.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCADDPlatform.Location = New System.Drawing.Point(146, 19)
        Me.txtCADDPlatform.Name = "txtCADDPlatform"
        Me.txtCADDPlatform.Size = New System.Drawing.Size(309, 20)
        Me.txtCADDPlatform.TabIndex = 1
        '
        'txtAcadLocation
        '
        Me.txtAcadLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAcadLocation.Enabled = False
        Me.txtAcadLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAcadLocation.Location = New System.Drawing.Point(146, 45)
        Me.txtAcadLocation.Name = "txtAcadLocation"
        Me.txtAcadLocation.Size = New System.Drawing.Size(309, 20)
        Me.txtAcadLocation.TabIndex = 1
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(56, 22)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(84, 13)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "CADD  Platform:"
        '
        'label17
        '
        Me.label17.AutoSize = True
        Me.label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label17.Location = New System.Drawing.Point(59, 101)
        Me.label17.Name = "label17"
        Me.label17.Size = New System.Drawing.Size(81, 13)
        Me.label17.TabIndex = 4
        Me.label17.Text = "Local Directory:"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.Location = New System.Drawing.Point(36, 49)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(104, 13)
        Me.label1.TabIndex = 0
        Me.label1.Text = "Installation Location:"
        '
        'txtLocalDirectoryReg
        '
        Me.txtLocalDirectoryReg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLocalDirectoryReg.Enabled = False
        Me.txtLocalDirectoryReg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLocalDirectoryReg.Location = New System.Drawing.Point(146, 97)
        Me.txtLocalDirectoryReg.Name = "txtLocalDirectoryReg"
        Me.txtLocalDirectoryReg.Size = New System.Drawing.Size(309, 20)
        Me.txtLocalDirectoryReg.TabIndex = 3
        '
        'label18
        '
        Me.label18.AutoSize = True
        Me.label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label18.Location = New System.Drawing.Point(54, 153)
        Me.label18.Name = "label18"
        Me.label18.Size = New System.Drawing.Size(86, 13)
        Me.label18.TabIndex = 8
        Me.label18.Text = "Server Directory:"
        '
        'txtServerDirectoryReg
        '
        Me.txtServerDirectoryReg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServerDirectoryReg.Enabled = False
        Me.txtServerDirectoryReg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerDirectoryReg.Location = New System.Drawing.Point(146, 149)
        Me.txtServerDirectoryReg.Name = "txtServerDirectoryReg"
        Me.txtServerDirectoryReg.Size = New System.Drawing.Size(309, 20)
        Me.txtServerDirectoryReg.TabIndex = 5
        '
        'label19
        '
        Me.label19.AutoSize = True
        Me.label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label19.Location = New System.Drawing.Point(47, 127)
        Me.label19.Name = "label19"
        Me.label19.Size = New System.Drawing.Size(93, 13)
        Me.label19.TabIndex = 10
        Me.label19.Text = "Projects Directory:"
        '
        'groupBox5
        '
        Me.groupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBox5.Controls.Add(Me.txtMediaName)
        Me.groupBox5.Controls.Add(Me.label23)
        Me.groupBox5.Controls.Add(Me.txtPlotDeviceName)
        Me.groupBox5.Controls.Add(Me.label22)
        Me.groupBox5.Controls.Add(Me.txtAutoCADProfileName)
        Me.groupBox5.Controls.Add(Me.Label13)
        Me.groupBox5.Controls.Add(Me.txtCivil3DProfileName)
        Me.groupBox5.Controls.Add(Me.label21)
        Me.groupBox5.Controls.Add(Me.txtReleaseVersion)
        Me.groupBox5.Controls.Add(Me.label20)
        Me.groupBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBox5.Location = New System.Drawing.Point(2, 1)
        Me.groupBox5.Name = "groupBox5"
        Me.groupBox5.Size = New System.Drawing.Size(461, 162)
        Me.groupBox5.TabIndex = 39
        Me.groupBox5.TabStop = False
        Me.groupBox5.Text = "Constants"
        '
        'txtMediaName
        '
        Me.txtMediaName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMediaName.Enabled = False
        Me.txtMediaName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMediaName.Location = New System.Drawing.Point(146, 125)
        Me.txtMediaName.Name = "txtMediaName"
        Me.txtMediaName.Size = New System.Drawing.Size(309, 20)
        Me.txtMediaName.TabIndex = 4
        '
        'label23
        '
        Me.label23.AutoSize = True
        Me.label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label23.Location = New System.Drawing.Point(70, 130)
        Me.label23.Name = "label23"
        Me.label23.Size = New System.Drawing.Size(70, 13)
        Me.label23.TabIndex = 20
        Me.label23.Text = "Media Name:"
        '
        'txtPlotDeviceName
        '
        Me.txtPlotDeviceName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPlotDeviceName.Enabled = False
        Me.txtPlotDeviceName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPlotDeviceName.Location = New System.Drawing.Point(146, 98)
        Me.txtPlotDeviceName.Name = "txtPlotDeviceName"
        Me.txtPlotDeviceName.Size = New System.Drawing.Size(309, 20)
        Me.txtPlotDeviceName.TabIndex = 3
        '
        'label22
        '
        Me.label22.AutoSize = True
        Me.label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label22.Location = New System.Drawing.Point(44, 103)
        Me.label22.Name = "label22"
        Me.label22.Size = New System.Drawing.Size(96, 13)
        Me.label22.TabIndex = 18
        Me.label22.Text = "Plot Device Name:"
        '
        'txtAutoCADProfileName
        '
        Me.txtAutoCADProfileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAutoCADProfileName.Enabled = False
        Me.txtAutoCADProfileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAutoCADProfileName.Location = New System.Drawing.Point(146, 72)
        Me.txtAutoCADProfileName.Name = "txtAutoCADProfileName"
        Me.txtAutoCADProfileName.Size = New System.Drawing.Size(309, 20)
        Me.txtAutoCADProfileName.TabIndex = 2
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(23, 77)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(117, 13)
        Me.Label13.TabIndex = 16
        Me.Label13.Text = "AutoCAD Profile Name:"
        '
        'txtCivil3DProfileName
        '
        Me.txtCivil3DProfileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCivil3DProfileName.Enabled = False
        Me.txtCivil3DProfileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCivil3DProfileName.Location = New System.Drawing.Point(146, 46)
        Me.txtCivil3DProfileName.Name = "txtCivil3DProfileName"
        Me.txtCivil3DProfileName.Size = New System.Drawing.Size(309, 20)
        Me.txtCivil3DProfileName.TabIndex = 2
        '
        'label21
        '
        Me.label21.AutoSize = True
        Me.label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label21.Location = New System.Drawing.Point(31, 51)
        Me.label21.Name = "label21"
        Me.label21.Size = New System.Drawing.Size(109, 13)
        Me.label21.TabIndex = 16
        Me.label21.Text = "Civil 3D Profile Name:"
        '
        'txtReleaseVersion
        '
        Me.txtReleaseVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReleaseVersion.Enabled = False
        Me.txtReleaseVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReleaseVersion.Location = New System.Drawing.Point(146, 19)
        Me.txtReleaseVersion.Name = "txtReleaseVersion"
        Me.txtReleaseVersion.Size = New System.Drawing.Size(309, 20)
        Me.txtReleaseVersion.TabIndex = 1
        '
        'label20
        '
        Me.label20.AutoSize = True
        Me.label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label20.Location = New System.Drawing.Point(53, 24)
        Me.label20.Name = "label20"
        Me.label20.Size = New System.Drawing.Size(87, 13)
        Me.label20.TabIndex = 14
        Me.label20.Text = "Release Version:"
        '
        'groupBox3
        '
        Me.groupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBox3.Controls.Add(Me.label25)
        Me.groupBox3.Controls.Add(Me.txtSupportDirectory)
        Me.groupBox3.Controls.Add(Me.label24)
        Me.groupBox3.Controls.Add(Me.txtTemplatesDirectory)
        Me.groupBox3.Controls.Add(Me.label15)
        Me.groupBox3.Controls.Add(Me.txtDataDirectory)
        Me.groupBox3.Controls.Add(Me.label14)
        Me.groupBox3.Controls.Add(Me.txtPlotDirectory)
        Me.groupBox3.Controls.Add(Me.label3)
        Me.groupBox3.Controls.Add(Me.txtProfileDirectory)
        Me.groupBox3.Controls.Add(Me.label2)
        Me.groupBox3.Controls.Add(Me.txtProjectTemplateDirectory)
        Me.groupBox3.Controls.Add(Me.txtAppsDirectory)
        Me.groupBox3.Controls.Add(Me.label8)
        Me.groupBox3.Controls.Add(Me.txtAppsUtlDirectory)
        Me.groupBox3.Controls.Add(Me.label7)
        Me.groupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBox3.Location = New System.Drawing.Point(2, 467)
        Me.groupBox3.Name = "groupBox3"
        Me.groupBox3.Size = New System.Drawing.Size(462, 233)
        Me.groupBox3.TabIndex = 42
        Me.groupBox3.TabStop = False
        Me.groupBox3.Text = "Directory Variables"
        '
        'label25
        '
        Me.label25.AutoSize = True
        Me.label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label25.Location = New System.Drawing.Point(48, 152)
        Me.label25.Name = "label25"
        Me.label25.Size = New System.Drawing.Size(92, 13)
        Me.label25.TabIndex = 34
        Me.label25.Text = "Support Directory:"
        '
        'txtSupportDirectory
        '
        Me.txtSupportDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSupportDirectory.Enabled = False
        Me.txtSupportDirectory.Location = New System.Drawing.Point(146, 149)
        Me.txtSupportDirectory.Name = "txtSupportDirectory"
        Me.txtSupportDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtSupportDirectory.TabIndex = 6
        '
        'label24
        '
        Me.label24.AutoSize = True
        Me.label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label24.Location = New System.Drawing.Point(36, 100)
        Me.label24.Name = "label24"
        Me.label24.Size = New System.Drawing.Size(104, 13)
        Me.label24.TabIndex = 32
        Me.label24.Text = "Templates Directory:"
        '
        'txtTemplatesDirectory
        '
        Me.txtTemplatesDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTemplatesDirectory.Enabled = False
        Me.txtTemplatesDirectory.Location = New System.Drawing.Point(146, 97)
        Me.txtTemplatesDirectory.Name = "txtTemplatesDirectory"
        Me.txtTemplatesDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtTemplatesDirectory.TabIndex = 4
        '
        'label15
        '
        Me.label15.AutoSize = True
        Me.label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label15.Location = New System.Drawing.Point(62, 74)
        Me.label15.Name = "label15"
        Me.label15.Size = New System.Drawing.Size(78, 13)
        Me.label15.TabIndex = 30
        Me.label15.Text = "Data Directory:"
        '
        'txtDataDirectory
        '
        Me.txtDataDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDataDirectory.Enabled = False
        Me.txtDataDirectory.Location = New System.Drawing.Point(146, 71)
        Me.txtDataDirectory.Name = "txtDataDirectory"
        Me.txtDataDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtDataDirectory.TabIndex = 3
        '
        'label14
        '
        Me.label14.AutoSize = True
        Me.label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label14.Location = New System.Drawing.Point(67, 204)
        Me.label14.Name = "label14"
        Me.label14.Size = New System.Drawing.Size(73, 13)
        Me.label14.TabIndex = 28
        Me.label14.Text = "Plot Directory:"
        '
        'txtPlotDirectory
        '
        Me.txtPlotDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPlotDirectory.Enabled = False
        Me.txtPlotDirectory.Location = New System.Drawing.Point(146, 201)
        Me.txtPlotDirectory.Name = "txtPlotDirectory"
        Me.txtPlotDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtPlotDirectory.TabIndex = 8
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label3.Location = New System.Drawing.Point(56, 178)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(84, 13)
        Me.label3.TabIndex = 26
        Me.label3.Text = "Profile Directory:"
        '
        'txtProfileDirectory
        '
        Me.txtProfileDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProfileDirectory.Enabled = False
        Me.txtProfileDirectory.Location = New System.Drawing.Point(146, 175)
        Me.txtProfileDirectory.Name = "txtProfileDirectory"
        Me.txtProfileDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtProfileDirectory.TabIndex = 7
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label2.Location = New System.Drawing.Point(5, 126)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(135, 13)
        Me.label2.TabIndex = 24
        Me.label2.Text = "Project Template Directory:"
        '
        'txtProjectTemplateDirectory
        '
        Me.txtProjectTemplateDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProjectTemplateDirectory.Enabled = False
        Me.txtProjectTemplateDirectory.Location = New System.Drawing.Point(146, 123)
        Me.txtProjectTemplateDirectory.Name = "txtProjectTemplateDirectory"
        Me.txtProjectTemplateDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtProjectTemplateDirectory.TabIndex = 5
        '
        'txtAppsDirectory
        '
        Me.txtAppsDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAppsDirectory.Enabled = False
        Me.txtAppsDirectory.Location = New System.Drawing.Point(146, 19)
        Me.txtAppsDirectory.Name = "txtAppsDirectory"
        Me.txtAppsDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtAppsDirectory.TabIndex = 1
        '
        'label8
        '
        Me.label8.AutoSize = True
        Me.label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label8.Location = New System.Drawing.Point(45, 48)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(95, 13)
        Me.label8.TabIndex = 20
        Me.label8.Text = "Apps Utl Directory:"
        '
        'txtAppsUtlDirectory
        '
        Me.txtAppsUtlDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAppsUtlDirectory.Enabled = False
        Me.txtAppsUtlDirectory.Location = New System.Drawing.Point(146, 45)
        Me.txtAppsUtlDirectory.Name = "txtAppsUtlDirectory"
        Me.txtAppsUtlDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtAppsUtlDirectory.TabIndex = 2
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label7.Location = New System.Drawing.Point(61, 22)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(79, 13)
        Me.label7.TabIndex = 22
        Me.label7.Text = "Apps Directory:"
        '
        'groupBox2
        '
        Me.groupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBox2.Controls.Add(Me.txtProjectsDirectory)
        Me.groupBox2.Controls.Add(Me.label4)
        Me.groupBox2.Controls.Add(Me.txtLocalDirectory)
        Me.groupBox2.Controls.Add(Me.label6)
        Me.groupBox2.Controls.Add(Me.txtServerDirectory)
        Me.groupBox2.Controls.Add(Me.label5)
        Me.groupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBox2.Location = New System.Drawing.Point(2, 358)
        Me.groupBox2.Name = "groupBox2"
        Me.groupBox2.Size = New System.Drawing.Size(462, 103)
        Me.groupBox2.TabIndex = 41
        Me.groupBox2.TabStop = False
        Me.groupBox2.Text = "Environment Variables"
        '
        'txtProjectsDirectory
        '
        Me.txtProjectsDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProjectsDirectory.Enabled = False
        Me.txtProjectsDirectory.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProjectsDirectory.Location = New System.Drawing.Point(146, 45)
        Me.txtProjectsDirectory.Name = "txtProjectsDirectory"
        Me.txtProjectsDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtProjectsDirectory.TabIndex = 2
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label4.Location = New System.Drawing.Point(59, 22)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(81, 13)
        Me.label4.TabIndex = 4
        Me.label4.Text = "Local Directory:"
        '
        'txtLocalDirectory
        '
        Me.txtLocalDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLocalDirectory.Enabled = False
        Me.txtLocalDirectory.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLocalDirectory.Location = New System.Drawing.Point(146, 19)
        Me.txtLocalDirectory.Name = "txtLocalDirectory"
        Me.txtLocalDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtLocalDirectory.TabIndex = 1
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label6.Location = New System.Drawing.Point(54, 74)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(86, 13)
        Me.label6.TabIndex = 8
        Me.label6.Text = "Server Directory:"
        '
        'txtServerDirectory
        '
        Me.txtServerDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServerDirectory.Enabled = False
        Me.txtServerDirectory.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerDirectory.Location = New System.Drawing.Point(146, 71)
        Me.txtServerDirectory.Name = "txtServerDirectory"
        Me.txtServerDirectory.Size = New System.Drawing.Size(309, 20)
        Me.txtServerDirectory.TabIndex = 3
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label5.Location = New System.Drawing.Point(47, 48)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(93, 13)
        Me.label5.TabIndex = 10
        Me.label5.Text = "Projects Directory:"
        '
        'formPELTELINEnvironmentInspector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(544, 461)
        Me.Controls.Add(Me.groupBox4)
        Me.Controls.Add(Me.groupBox1)
        Me.Controls.Add(Me.groupBox5)
        Me.Controls.Add(Me.groupBox3)
        Me.Controls.Add(Me.groupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(560, 500)
        Me.Name = "formPELTELINEnvironmentInspector"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "PELTELIN Environment Inspector"
        Me.groupBox4.ResumeLayout(False)
        Me.groupBox4.PerformLayout()
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.groupBox5.ResumeLayout(False)
        Me.groupBox5.PerformLayout()
        Me.groupBox3.ResumeLayout(False)
        Me.groupBox3.PerformLayout()
        Me.groupBox2.ResumeLayout(False)
        Me.groupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents groupBox4 As System.Windows.Forms.GroupBox
    Private WithEvents txtGSCommandString As System.Windows.Forms.TextBox
    Private WithEvents label12 As System.Windows.Forms.Label
    Private WithEvents label11 As System.Windows.Forms.Label
    Private WithEvents txtGSLibDirectory As System.Windows.Forms.TextBox
    Private WithEvents label10 As System.Windows.Forms.Label
    Private WithEvents txtGSTempDirectory As System.Windows.Forms.TextBox
    Private WithEvents label9 As System.Windows.Forms.Label
    Private WithEvents txtGhostScriptDirectory As System.Windows.Forms.TextBox
    Private WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents txtProgId As System.Windows.Forms.TextBox
    Private WithEvents label16 As System.Windows.Forms.Label
    Private WithEvents txtProjectsDirectoryReg As System.Windows.Forms.TextBox
    Private WithEvents txtAcadLocation As System.Windows.Forms.TextBox
    Private WithEvents label17 As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents txtLocalDirectoryReg As System.Windows.Forms.TextBox
    Private WithEvents label18 As System.Windows.Forms.Label
    Private WithEvents txtServerDirectoryReg As System.Windows.Forms.TextBox
    Private WithEvents label19 As System.Windows.Forms.Label
    Private WithEvents groupBox5 As System.Windows.Forms.GroupBox
    Private WithEvents txtMediaName As System.Windows.Forms.TextBox
    Private WithEvents label23 As System.Windows.Forms.Label
    Private WithEvents txtPlotDeviceName As System.Windows.Forms.TextBox
    Private WithEvents label22 As System.Windows.Forms.Label
    Private WithEvents txtCivil3DProfileName As System.Windows.Forms.TextBox
    Private WithEvents label21 As System.Windows.Forms.Label
    Private WithEvents txtReleaseVersion As System.Windows.Forms.TextBox
    Private WithEvents label20 As System.Windows.Forms.Label
    Private WithEvents groupBox3 As System.Windows.Forms.GroupBox
    Private WithEvents label25 As System.Windows.Forms.Label
    Private WithEvents txtSupportDirectory As System.Windows.Forms.TextBox
    Private WithEvents label24 As System.Windows.Forms.Label
    Private WithEvents txtTemplatesDirectory As System.Windows.Forms.TextBox
    Private WithEvents label15 As System.Windows.Forms.Label
    Private WithEvents txtDataDirectory As System.Windows.Forms.TextBox
    Private WithEvents label14 As System.Windows.Forms.Label
    Private WithEvents txtPlotDirectory As System.Windows.Forms.TextBox
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents txtProfileDirectory As System.Windows.Forms.TextBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents txtProjectTemplateDirectory As System.Windows.Forms.TextBox
    Private WithEvents txtAppsDirectory As System.Windows.Forms.TextBox
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents txtAppsUtlDirectory As System.Windows.Forms.TextBox
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents groupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents txtProjectsDirectory As System.Windows.Forms.TextBox
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents txtLocalDirectory As System.Windows.Forms.TextBox
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents txtServerDirectory As System.Windows.Forms.TextBox
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents txtAutoCADProfileName As System.Windows.Forms.TextBox
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents txtCADDPlatform As System.Windows.Forms.TextBox
    Private WithEvents Label26 As System.Windows.Forms.Label
End Class
End Namespace
