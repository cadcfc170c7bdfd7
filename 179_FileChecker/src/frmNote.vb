''' <summary>
''' Shows a note (Note1 or Note2 of frmMain) with a check box to stop showing it; frmMain reads
''' CheckBoxShowThisNote when the note closes.
''' </summary>
Public Class frmNote
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' LabelNote gets the text passed to ShowDialog. CheckBoxShowThisNote is only read by the
    ''' caller after the dialog closes. ButtonOK is the one button.
    ''' </summary>
    Friend WithEvents LabelNote As System.Windows.Forms.Label
    Friend WithEvents CheckBoxShowThisNote As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        Me.LabelNote = New System.Windows.Forms.Label
        Me.CheckBoxShowThisNote = New System.Windows.Forms.CheckBox
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.LabelNote.Name = "LabelNote"
        Me.CheckBoxShowThisNote.Name = "CheckBoxShowThisNote"
        Me.ButtonOK.Name = "ButtonOK"
        ' The label takes the top 96 pixels of the 148-pixel client area, and the check box and OK
        ' button share one row just below it.
        Me.LabelNote.SetBounds(12, 12, 396, 96)
        Me.CheckBoxShowThisNote.SetBounds(12, 116, 260, 20)
        Me.CheckBoxShowThisNote.Text = "Don't show this note again"
        Me.ButtonOK.SetBounds(333, 114, 75, 23)
        Me.ButtonOK.Text = "OK"
        ' A DialogResult of OK on the button closes the modal dialog with that result without any
        ' Click handler. AcceptButton makes Enter do the same.
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButton = Me.ButtonOK
        Me.ClientSize = New System.Drawing.Size(420, 148)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LabelNote, Me.CheckBoxShowThisNote, Me.ButtonOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "frmNote"
        Me.Text = "Note"
    End Sub

    ''' <summary>
    ''' Sets the label text before the base ShowDialog runs, so the note is in place when the form
    ''' first paints. The result is OK from the button or Enter, or Cancel when the close box is
    ''' used.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal Note As String) As System.Windows.Forms.DialogResult
        Me.LabelNote.Text = Note
        Return MyBase.ShowDialog()
    End Function

End Class
