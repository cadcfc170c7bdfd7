<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmWorkspaceDr
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWorkspaceDr))
        Me.cmdCleanAll = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.cmdSelectNone = New System.Windows.Forms.Button()
        Me.cmdSelectAll = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmdOpenOrg = New System.Windows.Forms.Button()
        Me.CmdOpenWS = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TxtMELTARAVersion = New System.Windows.Forms.Label()
        Me.TxtCC = New System.Windows.Forms.Label()
        Me.TxtPro = New System.Windows.Forms.Label()
        Me.txtPELTELIN = New System.Windows.Forms.Label()
        Me.txtMS = New System.Windows.Forms.Label()
        Me.TxtOBDVersion = New System.Windows.Forms.Label()
        Me.TxtORDVersion = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtVersions = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCleanAll
        '
        Me.cmdCleanAll.BackColor = System.Drawing.Color.LightGray
        Me.cmdCleanAll.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdCleanAll.FlatAppearance.CheckedBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdCleanAll.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdCleanAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdCleanAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCleanAll.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdCleanAll.Location = New System.Drawing.Point(289, 210)
        Me.cmdCleanAll.Margin = New System.Windows.Forms.Padding(1)
        Me.cmdCleanAll.Name = "cmdCleanAll"
        Me.cmdCleanAll.Size = New System.Drawing.Size(101, 25)
        Me.cmdCleanAll.TabIndex = 6
        Me.cmdCleanAll.TabStop = False
        Me.cmdCleanAll.Text = "Run"
        Me.ToolTip1.SetToolTip(Me.cmdCleanAll, "Run All Selected Items" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cmdCleanAll.UseCompatibleTextRendering = True
        Me.cmdCleanAll.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.LightGray
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.FlatAppearance.CheckedBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdExit.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdExit.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdExit.Location = New System.Drawing.Point(399, 210)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(1)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(101, 25)
        Me.cmdExit.TabIndex = 7
        Me.cmdExit.TabStop = False
        Me.cmdExit.Text = "Close"
        Me.ToolTip1.SetToolTip(Me.cmdExit, "Exit Without Processing" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Selected Items" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cmdExit.UseCompatibleTextRendering = True
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(11, 5)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(92, 39)
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'cmdClear
        '
        Me.cmdClear.BackColor = System.Drawing.Color.LightGray
        Me.cmdClear.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdClear.FlatAppearance.CheckedBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdClear.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdClear.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClear.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdClear.Location = New System.Drawing.Point(7, 48)
        Me.cmdClear.Margin = New System.Windows.Forms.Padding(1)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(123, 25)
        Me.cmdClear.TabIndex = 5
        Me.cmdClear.TabStop = False
        Me.cmdClear.Text = "Invert Selection"
        Me.ToolTip1.SetToolTip(Me.cmdClear, "Invert Selected Items" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cmdClear.UseCompatibleTextRendering = True
        Me.cmdClear.UseVisualStyleBackColor = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.Color.LightGray
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 244)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(725, 10)
        Me.ProgressBar1.TabIndex = 9
        '
        'CheckBox1
        '
        Me.CheckBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox1.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.CheckBox1.FlatAppearance.BorderSize = 3
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.ForeColor = System.Drawing.SystemColors.Desktop
        Me.CheckBox1.Location = New System.Drawing.Point(35, 12)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(304, 21)
        Me.CheckBox1.TabIndex = 1
        Me.CheckBox1.TabStop = False
        Me.CheckBox1.Text = "Clear Crash - End All Connect Processes"
        Me.ToolTip1.SetToolTip(Me.CheckBox1, "Clears all Connect Processes from the Windows Task Manager.")
        Me.CheckBox1.UseCompatibleTextRendering = True
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox6
        '
        Me.CheckBox6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox6.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.CheckBox6.FlatAppearance.BorderSize = 3
        Me.CheckBox6.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox6.ForeColor = System.Drawing.SystemColors.Desktop
        Me.CheckBox6.Location = New System.Drawing.Point(35, 43)
        Me.CheckBox6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(304, 21)
        Me.CheckBox6.TabIndex = 11
        Me.CheckBox6.TabStop = False
        Me.CheckBox6.Text = "Remove All Temporary User Preference Files "
        Me.ToolTip1.SetToolTip(Me.CheckBox6, "This action willl restore all Connect applications to thier Installed state.")
        Me.CheckBox6.UseCompatibleTextRendering = True
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'cmdSelectNone
        '
        Me.cmdSelectNone.BackColor = System.Drawing.Color.LightGray
        Me.cmdSelectNone.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdSelectNone.FlatAppearance.CheckedBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdSelectNone.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdSelectNone.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdSelectNone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSelectNone.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdSelectNone.Location = New System.Drawing.Point(7, 25)
        Me.cmdSelectNone.Margin = New System.Windows.Forms.Padding(1)
        Me.cmdSelectNone.Name = "cmdSelectNone"
        Me.cmdSelectNone.Size = New System.Drawing.Size(123, 25)
        Me.cmdSelectNone.TabIndex = 14
        Me.cmdSelectNone.TabStop = False
        Me.cmdSelectNone.Text = "Select None"
        Me.ToolTip1.SetToolTip(Me.cmdSelectNone, "Clear All Selected Items.")
        Me.cmdSelectNone.UseCompatibleTextRendering = True
        Me.cmdSelectNone.UseVisualStyleBackColor = False
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.BackColor = System.Drawing.Color.LightGray
        Me.cmdSelectAll.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdSelectAll.FlatAppearance.CheckedBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdSelectAll.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdSelectAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSelectAll.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdSelectAll.Location = New System.Drawing.Point(7, 2)
        Me.cmdSelectAll.Margin = New System.Windows.Forms.Padding(1)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.Size = New System.Drawing.Size(123, 25)
        Me.cmdSelectAll.TabIndex = 15
        Me.cmdSelectAll.TabStop = False
        Me.cmdSelectAll.Text = "Select All"
        Me.ToolTip1.SetToolTip(Me.cmdSelectAll, "Select All ")
        Me.cmdSelectAll.UseCompatibleTextRendering = True
        Me.cmdSelectAll.UseVisualStyleBackColor = False
        '
        'CmdOpenOrg
        '
        Me.CmdOpenOrg.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdOpenOrg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOpenOrg.Location = New System.Drawing.Point(7, 146)
        Me.CmdOpenOrg.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CmdOpenOrg.Name = "CmdOpenOrg"
        Me.CmdOpenOrg.Size = New System.Drawing.Size(32, 22)
        Me.CmdOpenOrg.TabIndex = 37
        Me.CmdOpenOrg.TabStop = False
        Me.CmdOpenOrg.Text = "..."
        Me.ToolTip1.SetToolTip(Me.CmdOpenOrg, "Browse to the PELTELIN Organization Folder")
        Me.CmdOpenOrg.UseVisualStyleBackColor = False
        '
        'CmdOpenWS
        '
        Me.CmdOpenWS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdOpenWS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOpenWS.Location = New System.Drawing.Point(7, 171)
        Me.CmdOpenWS.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CmdOpenWS.Name = "CmdOpenWS"
        Me.CmdOpenWS.Size = New System.Drawing.Size(32, 22)
        Me.CmdOpenWS.TabIndex = 38
        Me.CmdOpenWS.TabStop = False
        Me.CmdOpenWS.Text = "..."
        Me.ToolTip1.SetToolTip(Me.CmdOpenWS, "Browse to the PELTELIN Worksets Folder")
        Me.CmdOpenWS.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Location = New System.Drawing.Point(7, 210)
        Me.Button1.Margin = New System.Windows.Forms.Padding(1)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(132, 25)
        Me.Button1.TabIndex = 45
        Me.Button1.TabStop = False
        Me.Button1.Text = "Configure Workspace"
        Me.ToolTip1.SetToolTip(Me.Button1, "Sets Up The PELTELIN Workspace")
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Location = New System.Drawing.Point(148, 210)
        Me.Button2.Margin = New System.Windows.Forms.Padding(1)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(132, 25)
        Me.Button2.TabIndex = 48
        Me.Button2.TabStop = False
        Me.Button2.Text = "Supported Versions"
        Me.ToolTip1.SetToolTip(Me.Button2, "Sets Up The PELTELIN Workspace")
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 17)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "1."
        Me.Label1.UseCompatibleTextRendering = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 17)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "2."
        Me.Label2.UseCompatibleTextRendering = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.cmdSelectAll)
        Me.Panel1.Controls.Add(Me.cmdClear)
        Me.Panel1.Controls.Add(Me.cmdSelectNone)
        Me.Panel1.Location = New System.Drawing.Point(8, 51)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(139, 79)
        Me.Panel1.TabIndex = 24
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.CheckBox1)
        Me.Panel2.Controls.Add(Me.CheckBox6)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(154, 51)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(341, 79)
        Me.Panel2.TabIndex = 25
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.Label6.Location = New System.Drawing.Point(1355, 6)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(202, 26)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "For Help and a List of Voice " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Commands Press F1 or Say ""Help"""
        '
        'PictureBox2
        '
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox2.Location = New System.Drawing.Point(1315, 5)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(37, 36)
        Me.PictureBox2.TabIndex = 27
        Me.PictureBox2.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(264, 28)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(0, 15)
        Me.Label7.TabIndex = 28
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(40, 151)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(179, 15)
        Me.Label10.TabIndex = 31
        Me.Label10.Text = "PELTELIN_ORGANIZATION_2024 ="
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(39, 173)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(159, 15)
        Me.Label11.TabIndex = 32
        Me.Label11.Text = "PELTELIN_WORKSETS_2024 ="
        '
        'PictureBox3
        '
        Me.PictureBox3.BackgroundImage = CType(resources.GetObject("PictureBox3.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox3.InitialImage = CType(resources.GetObject("PictureBox3.InitialImage"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(1317, 7)
        Me.PictureBox3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(32, 28)
        Me.PictureBox3.TabIndex = 34
        Me.PictureBox3.TabStop = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.LightGray
        Me.Label12.ForeColor = System.Drawing.Color.Red
        Me.Label12.Location = New System.Drawing.Point(1307, 36)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(0, 15)
        Me.Label12.TabIndex = 35
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(1251, 5)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(61, 30)
        Me.Label13.TabIndex = 36
        Me.Label13.Text = "Click to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Mute -->"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(620, 7)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(108, 13)
        Me.Label14.TabIndex = 39
        Me.Label14.Text = "Press F1 For Help"
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.LightGray
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(222, 151)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(273, 14)
        Me.TextBox1.TabIndex = 40
        Me.TextBox1.TabStop = False
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.Color.LightGray
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(197, 173)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(298, 14)
        Me.TextBox2.TabIndex = 41
        Me.TextBox2.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.TxtMELTARAVersion)
        Me.Panel3.Controls.Add(Me.TxtCC)
        Me.Panel3.Controls.Add(Me.TxtPro)
        Me.Panel3.Controls.Add(Me.txtPELTELIN)
        Me.Panel3.Controls.Add(Me.txtMS)
        Me.Panel3.Controls.Add(Me.TxtOBDVersion)
        Me.Panel3.Controls.Add(Me.TxtORDVersion)
        Me.Panel3.Location = New System.Drawing.Point(506, 51)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(227, 182)
        Me.Panel3.TabIndex = 46
        '
        'TxtMELTARAVersion
        '
        Me.TxtMELTARAVersion.AutoSize = True
        Me.TxtMELTARAVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMELTARAVersion.Location = New System.Drawing.Point(8, 80)
        Me.TxtMELTARAVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TxtMELTARAVersion.Name = "TxtMELTARAVersion"
        Me.TxtMELTARAVersion.Size = New System.Drawing.Size(0, 16)
        Me.TxtMELTARAVersion.TabIndex = 54
        '
        'TxtCC
        '
        Me.TxtCC.AutoSize = True
        Me.TxtCC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCC.Location = New System.Drawing.Point(8, 153)
        Me.TxtCC.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TxtCC.Name = "TxtCC"
        Me.TxtCC.Size = New System.Drawing.Size(0, 16)
        Me.TxtCC.TabIndex = 53
        '
        'TxtPro
        '
        Me.TxtPro.AutoSize = True
        Me.TxtPro.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPro.Location = New System.Drawing.Point(8, 129)
        Me.TxtPro.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TxtPro.Name = "TxtPro"
        Me.TxtPro.Size = New System.Drawing.Size(0, 16)
        Me.TxtPro.TabIndex = 52
        '
        'txtPELTELIN
        '
        Me.txtPELTELIN.AutoSize = True
        Me.txtPELTELIN.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPELTELIN.Location = New System.Drawing.Point(8, 7)
        Me.txtPELTELIN.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txtPELTELIN.Name = "txtPELTELIN"
        Me.txtPELTELIN.Size = New System.Drawing.Size(0, 16)
        Me.txtPELTELIN.TabIndex = 51
        '
        'txtMS
        '
        Me.txtMS.AutoSize = True
        Me.txtMS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMS.Location = New System.Drawing.Point(8, 31)
        Me.txtMS.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txtMS.Name = "txtMS"
        Me.txtMS.Size = New System.Drawing.Size(7, 16)
        Me.txtMS.TabIndex = 50
        Me.txtMS.Text = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TxtOBDVersion
        '
        Me.TxtOBDVersion.AutoSize = True
        Me.TxtOBDVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtOBDVersion.Location = New System.Drawing.Point(8, 104)
        Me.TxtOBDVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TxtOBDVersion.Name = "TxtOBDVersion"
        Me.TxtOBDVersion.Size = New System.Drawing.Size(0, 16)
        Me.TxtOBDVersion.TabIndex = 49
        '
        'TxtORDVersion
        '
        Me.TxtORDVersion.AutoSize = True
        Me.TxtORDVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtORDVersion.Location = New System.Drawing.Point(8, 55)
        Me.TxtORDVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TxtORDVersion.Name = "TxtORDVersion"
        Me.TxtORDVersion.Size = New System.Drawing.Size(0, 16)
        Me.TxtORDVersion.TabIndex = 48
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(157, 5)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(400, 15)
        Me.Label8.TabIndex = 47
        Me.Label8.Text = "This Application Will Remove All Temporary Files and Folders"
        '
        'txtVersions
        '
        Me.txtVersions.AutoSize = True
        Me.txtVersions.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVersions.Location = New System.Drawing.Point(527, 31)
        Me.txtVersions.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txtVersions.Name = "txtVersions"
        Me.txtVersions.Size = New System.Drawing.Size(148, 15)
        Me.txtVersions.TabIndex = 49
        Me.txtVersions.Text = "Installed Product Versions"
        '
        'FrmWorkspaceDr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(746, 262)
        Me.Controls.Add(Me.txtVersions)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.CmdOpenWS)
        Me.Controls.Add(Me.CmdOpenOrg)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdCleanAll)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox3)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.Desktop
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmWorkspaceDr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Workspace Doctor - PELTELIN Version 2024"
        Me.ToolTip1.SetToolTip(Me, "Press F1 For Help")
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCleanAll As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
  Friend WithEvents cmdClear As System.Windows.Forms.Button
  Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
  Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
  Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
  Friend WithEvents cmdSelectNone As System.Windows.Forms.Button
  Friend WithEvents cmdSelectAll As System.Windows.Forms.Button
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents Panel2 As System.Windows.Forms.Panel
  Friend WithEvents List1 As System.Windows.Forms.ListBox
  Friend WithEvents Command1 As System.Windows.Forms.Button
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents Label10 As System.Windows.Forms.Label
  Friend WithEvents Label11 As System.Windows.Forms.Label
  Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
  Friend WithEvents Label12 As System.Windows.Forms.Label
  Friend WithEvents Label13 As System.Windows.Forms.Label
  Friend WithEvents CmdOpenOrg As System.Windows.Forms.Button
  Friend WithEvents CmdOpenWS As System.Windows.Forms.Button
  Friend WithEvents Label14 As System.Windows.Forms.Label
  Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
  Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
  Friend WithEvents Button1 As System.Windows.Forms.Button
  Friend WithEvents Panel3 As System.Windows.Forms.Panel
  Friend WithEvents TxtMELTARAVersion As Label
  Friend WithEvents TxtCC As Label
  Friend WithEvents TxtPro As Label
  Friend WithEvents txtPELTELIN As Label
  Friend WithEvents txtMS As Label
  Friend WithEvents TxtOBDVersion As Label
  Friend WithEvents TxtORDVersion As Label
  Friend WithEvents Label8 As Label
  Friend WithEvents Button2 As Button
  Friend WithEvents txtVersions As Label
End Class
