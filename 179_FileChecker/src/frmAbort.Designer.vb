Partial Class frmAbort
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnAbort As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ImageListClock As System.Windows.Forms.ImageList
    Friend WithEvents lblElapsedTime As System.Windows.Forms.Label
    Friend WithEvents ClockTimer As System.Windows.Forms.Timer
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents FolderTimer As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbort))
        Me.btnAbort = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ImageListClock = New System.Windows.Forms.ImageList(Me.components)
        Me.ClockTimer = New System.Windows.Forms.Timer(Me.components)
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.lblElapsedTime = New System.Windows.Forms.Label()
        Me.FolderTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnAbort
        '
        Me.btnAbort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbort.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.btnAbort.Location = New System.Drawing.Point(150, 38)
        Me.btnAbort.Name = "btnAbort"
        Me.btnAbort.Size = New System.Drawing.Size(75, 23)
        Me.btnAbort.TabIndex = 0
        Me.btnAbort.Text = "Cancel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(33, 33)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'ImageListClock
        '
        Me.ImageListClock.ImageStream = CType(resources.GetObject("ImageListClock.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListClock.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListClock.Images.SetKeyName(0, "")
        Me.ImageListClock.Images.SetKeyName(1, "")
        Me.ImageListClock.Images.SetKeyName(2, "")
        Me.ImageListClock.Images.SetKeyName(3, "")
        Me.ImageListClock.Images.SetKeyName(4, "")
        Me.ImageListClock.Images.SetKeyName(5, "")
        Me.ImageListClock.Images.SetKeyName(6, "")
        Me.ImageListClock.Images.SetKeyName(7, "")
        Me.ImageListClock.Images.SetKeyName(8, "")
        Me.ImageListClock.Images.SetKeyName(9, "")
        Me.ImageListClock.Images.SetKeyName(10, "")
        Me.ImageListClock.Images.SetKeyName(11, "")
        '
        'ClockTimer
        '
        Me.ClockTimer.Interval = 1000
        '
        'lblCaption
        '
        Me.lblCaption.BackColor = System.Drawing.SystemColors.Info
        Me.lblCaption.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(374, 23)
        Me.lblCaption.TabIndex = 9
        Me.lblCaption.Text = "Processing project files..."
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblElapsedTime
        '
        Me.lblElapsedTime.BackColor = System.Drawing.SystemColors.Info
        Me.lblElapsedTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblElapsedTime.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblElapsedTime.Location = New System.Drawing.Point(0, 92)
        Me.lblElapsedTime.Name = "lblElapsedTime"
        Me.lblElapsedTime.Size = New System.Drawing.Size(374, 23)
        Me.lblElapsedTime.TabIndex = 11
        Me.lblElapsedTime.Text = "Calculating SHA1 hash code for each file in project."
        Me.lblElapsedTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FolderTimer
        '
        Me.FolderTimer.Interval = 10
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 76)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(374, 16)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Note: Click once to activate form, then again to cancel."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmAbort
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(374, 115)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblElapsedTime)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnAbort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbort"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "FileChecker"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
