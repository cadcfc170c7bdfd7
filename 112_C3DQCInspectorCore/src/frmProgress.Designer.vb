<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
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
        Me.progBar = New System.Windows.Forms.ProgressBar()
        Me.lblFileOfNumber = New System.Windows.Forms.Label()
        Me.lblCurrentFilename = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'progBar
        '
        Me.progBar.Location = New System.Drawing.Point(12, 25)
        Me.progBar.Name = "progBar"
        Me.progBar.Size = New System.Drawing.Size(399, 23)
        Me.progBar.TabIndex = 0
        '
        'lblFileOfNumber
        '
        Me.lblFileOfNumber.AutoSize = True
        Me.lblFileOfNumber.Location = New System.Drawing.Point(12, 67)
        Me.lblFileOfNumber.Name = "lblFileOfNumber"
        Me.lblFileOfNumber.Size = New System.Drawing.Size(39, 13)
        Me.lblFileOfNumber.TabIndex = 1
        Me.lblFileOfNumber.Text = "Label1"
        '
        'lblCurrentFilename
        '
        Me.lblCurrentFilename.AutoSize = True
        Me.lblCurrentFilename.Location = New System.Drawing.Point(12, 99)
        Me.lblCurrentFilename.Name = "lblCurrentFilename"
        Me.lblCurrentFilename.Size = New System.Drawing.Size(39, 13)
        Me.lblCurrentFilename.TabIndex = 2
        Me.lblCurrentFilename.Text = "Label2"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(348, 150)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 185)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblCurrentFilename)
        Me.Controls.Add(Me.lblFileOfNumber)
        Me.Controls.Add(Me.progBar)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgress"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "QCInspector Progress"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents progBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblFileOfNumber As System.Windows.Forms.Label
    Friend WithEvents lblCurrentFilename As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
