''' <summary>
''' The timed result popup shown when a drawing (046: a design file) closes or QCCheck runs: an icon and the result
''' message. The caller shows it, waits, and disposes it.
''' </summary>
Public Class frmClosing
    Inherits System.Windows.Forms.Form

    Friend WithEvents picBox As System.Windows.Forms.PictureBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label

    Public Sub New()
        picBox = New System.Windows.Forms.PictureBox()
        lblMessage = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        picBox.Location = New System.Drawing.Point(12, 12)
        picBox.Size = New System.Drawing.Size(32, 32)
        picBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        picBox.Name = "picBox"
        lblMessage.Location = New System.Drawing.Point(56, 12)
        lblMessage.AutoSize = True
        lblMessage.MaximumSize = New System.Drawing.Size(560, 0)
        lblMessage.Name = "lblMessage"
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Padding = New System.Windows.Forms.Padding(0, 0, 12, 12)
        Me.Controls.Add(picBox)
        Me.Controls.Add(lblMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.Text = "QC Inspector"
        Me.Name = "frmClosing"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
