<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFeedBack
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents LabelCopyright As System.Windows.Forms.Label
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents LabelVersion As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LabelDescription1 As System.Windows.Forms.Label
    Friend WithEvents LabelDescription2 As System.Windows.Forms.Label
    Friend WithEvents LabelDescription3 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LinkLabelBRIRINIXDownloadSoftware As System.Windows.Forms.LinkLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFeedBack))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.LabelCopyright = New System.Windows.Forms.Label()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LabelDescription1 = New System.Windows.Forms.Label()
        Me.LabelDescription2 = New System.Windows.Forms.Label()
        Me.LabelDescription3 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LinkLabelBRIRINIXDownloadSoftware = New System.Windows.Forms.LinkLabel()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(336, 16)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'LabelName
        '
        Me.LabelName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelName.Location = New System.Drawing.Point(105, 11)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(176, 24)
        Me.LabelName.TabIndex = 2
        Me.LabelName.Text = "FileChecker"
        Me.LabelName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCopyright
        '
        Me.LabelCopyright.BackColor = System.Drawing.Color.Transparent
        Me.LabelCopyright.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCopyright.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelCopyright.Location = New System.Drawing.Point(0, 272)
        Me.LabelCopyright.Name = "LabelCopyright"
        Me.LabelCopyright.Size = New System.Drawing.Size(446, 16)
        Me.LabelCopyright.TabIndex = 3
        Me.LabelCopyright.Text = "Copyright © 2004-2008 Example Roads Agency, All rights reserved."
        '
        'LabelVersion
        '
        Me.LabelVersion.Location = New System.Drawing.Point(105, 43)
        Me.LabelVersion.Name = "LabelVersion"
        Me.LabelVersion.Size = New System.Drawing.Size(268, 24)
        Me.LabelVersion.TabIndex = 4
        Me.LabelVersion.Text = "Version 1.0.0"
        Me.LabelVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.LabelVersion, "Full version number")
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(32, 11)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(56, 56)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 6
        Me.PictureBox2.TabStop = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(3, 132)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(446, 16)
        Me.LinkLabel1.TabIndex = 10
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "eMail: Sam Doe (sam.doe@roads.example)"
        '
        'LabelDescription1
        '
        Me.LabelDescription1.Location = New System.Drawing.Point(3, 82)
        Me.LabelDescription1.Name = "LabelDescription1"
        Me.LabelDescription1.Size = New System.Drawing.Size(441, 46)
        Me.LabelDescription1.TabIndex = 11
        Me.LabelDescription1.Text = "Please use the email link below for comments or suggestions. Your feedback is wel" & _
    "come. FileChecker is updated on a regular basis. Changes are often the result of" & _
    " user input."
        '
        'LabelDescription2
        '
        Me.LabelDescription2.Location = New System.Drawing.Point(3, 155)
        Me.LabelDescription2.Name = "LabelDescription2"
        Me.LabelDescription2.Size = New System.Drawing.Size(441, 44)
        Me.LabelDescription2.TabIndex = 12
        Me.LabelDescription2.Text = "Attach a FileChecker.htm report to demonstrate errors or ommisions. All email wil" & _
    "l be answered promptly. The goal of FileChecker is to provide the best project c" & _
    "hecking possible."
        '
        'LabelDescription3
        '
        Me.LabelDescription3.Location = New System.Drawing.Point(3, 203)
        Me.LabelDescription3.Name = "LabelDescription3"
        Me.LabelDescription3.Size = New System.Drawing.Size(441, 32)
        Me.LabelDescription3.TabIndex = 13
        Me.LabelDescription3.Text = "Frequently check the BRIRINIX web site for the latest updates and other important inf" & _
    "ormation. See the link below for the latest FileChecker software."
        '
        'LinkLabelBRIRINIXDownloadSoftware
        '
        Me.LinkLabelBRIRINIXDownloadSoftware.Location = New System.Drawing.Point(3, 239)
        Me.LinkLabelBRIRINIXDownloadSoftware.Name = "LinkLabelBRIRINIXDownloadSoftware"
        Me.LinkLabelBRIRINIXDownloadSoftware.Size = New System.Drawing.Size(446, 23)
        Me.LinkLabelBRIRINIXDownloadSoftware.TabIndex = 14
        Me.LinkLabelBRIRINIXDownloadSoftware.TabStop = True
        Me.LinkLabelBRIRINIXDownloadSoftware.Text = "http://www.roads.example/cadd/downloads/software/"
        Me.LinkLabelBRIRINIXDownloadSoftware.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmFeedBack
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(446, 288)
        Me.ControlBox = False
        Me.Controls.Add(Me.LinkLabelBRIRINIXDownloadSoftware)
        Me.Controls.Add(Me.LabelDescription3)
        Me.Controls.Add(Me.LabelDescription2)
        Me.Controls.Add(Me.LabelDescription1)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.LabelVersion)
        Me.Controls.Add(Me.LabelCopyright)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmFeedBack"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "User Feedback"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
