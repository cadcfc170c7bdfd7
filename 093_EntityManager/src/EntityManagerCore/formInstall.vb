Namespace EntityManagerCore
''' <summary>
''' Shows how the custom database is made (written here; the project named it and declared it nowhere): the message
''' in a read-only box, closed with OK.
''' </summary>
Public Class formInstall
    Inherits Form

    Friend WithEvents TextBoxMessage As TextBox
    Friend WithEvents ButtonOK As Button

    Public Sub New(message As String, modal As Boolean)
        Text = "Creating Custom Database for Entity Manager"
        Size = New Size(640, 320)
        StartPosition = FormStartPosition.CenterParent
        TextBoxMessage = New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .Text = message,
            .ScrollBars = ScrollBars.Vertical}
        ButtonOK = New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom, .Visible = modal}
        Controls.Add(TextBoxMessage)
        Controls.Add(ButtonOK)
        AcceptButton = ButtonOK
    End Sub
End Class
End Namespace
