' Shows a warning dialog with a layer name and file name read from shared variables, in quotes.
' Clicking the form or any listed label closes it with OK, and so does unchecking the checkbox. On
' closing, the checkbox state is saved to the ShowLayerWarning setting and copied to the main
' form's menu item.
Namespace EntityManagerCore
Public Class formLayerWarning
    Private Sub formLayerWarning_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Runs however the form closes, so the setting and the menu check stay in step with the
        ' checkbox.
        My.Settings.ShowLayerWarning = CheckBoxisValidLayerWarning.Checked
        frmMain.ToolStripMenuItemShowLayerWarning.Checked = My.Settings.ShowLayerWarning
    End Sub

    Private Sub formLayerWarning_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LabelLayername.Text = """" & isValidLayerLayername & """"
        LabelFilename.Text = """" & isValidLayerFilename & """"
    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click, Label2.Click, Label1.Click, LabelLayername.Click, LabelFilename.Click, LabelEscape.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub formLayerWarning_MouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CheckBoxisValidLayerWarning_Click(sender As Object, e As EventArgs) Handles CheckBoxisValidLayerWarning.Click
        ' Unchecking dismisses the dialog at once, but checking the box leaves it open.
        If CheckBoxisValidLayerWarning.Checked = False Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ' Unlike the other handlers, this one sets only the result and does not call Close.
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
End Namespace
