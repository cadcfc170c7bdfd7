' Shows a warning dialog that displays the layer and file names from isValidLayerLayername and
' isValidLayerFilename in quotes. Clicking the form or any label closes it with OK, and so does
' unchecking the checkbox. On closing, the checkbox state is saved to settings.
Namespace EntityManager
Public Class formLayerWarning
    Private Sub formLayerWarning_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        My.Settings.ShowLayerWarning = CheckBoxisValidLayerWarning.Checked

        ' Mirrors the saved setting onto the main form's menu item so both show the same state.
        frmMain.ToolStripMenuItemShowLayerWarning.Checked = My.Settings.ShowLayerWarning

    End Sub

    Private Sub formLayerWarning_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LabelLayername.Text = """" & isValidLayerLayername & """"
        LabelFilename.Text = """" & isValidLayerFilename & """"

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click, Label2.Click, Label1.Click, LabelLayername.Click, LabelFilename.Click, LabelEscape.Click
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub formLayerWarning_MouseClick(sender As Object, e As Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CheckBoxisValidLayerWarning_Click(sender As Object, e As EventArgs) Handles CheckBoxisValidLayerWarning.Click
        If CheckBoxisValidLayerWarning.Checked = False Then
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ' No Close call; for a modal dialog, setting DialogResult closes it, and FormClosing still
        ' saves the checkbox.
        DialogResult = DialogResult.Cancel

    End Sub
End Class
End Namespace
