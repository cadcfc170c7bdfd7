Namespace EntityManagerCore
''' <summary>
''' Warns that the checked pay items of the Selected list, not the tree's, are in use (written here; the project
''' named it and declared it nowhere). "Do not show again" clears ShowSelectedPayitemsWarning.
''' </summary>
Public Class formWarnSelectedPayitems
    Inherits Form

    Friend WithEvents LabelWarning As Label
    Friend WithEvents CheckBoxDoNotShow As CheckBox
    Friend WithEvents ButtonOK As Button

    Public Sub New()
        Text = AppTitle
        Size = New Size(420, 170)
        StartPosition = FormStartPosition.CenterParent
        LabelWarning = New Label With {.Dock = DockStyle.Top, .Height = 60,
            .Text = "The checked pay items of the Selected Pay Items list are used, starting with " &
                    If(SelectedPayitem IsNot Nothing, SelectedPayitem.Text, "the first") & "."}
        CheckBoxDoNotShow = New CheckBox With {.Text = "Do not show again", .Location = New Point(10, 70), .AutoSize = True}
        ButtonOK = New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(320, 100)}
        Controls.AddRange(New Control() {LabelWarning, CheckBoxDoNotShow, ButtonOK})
        AcceptButton = ButtonOK
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If CheckBoxDoNotShow.Checked Then ShowSelectedPayitemsWarning = False
    End Sub
End Class
End Namespace
