Namespace EntityManagerCore
''' <summary>About the plug-in (written here; the project named it and declared it nowhere): title, version and
''' copyright of the assembly.</summary>
Public Class formAboutBox
    Inherits Form

    Friend WithEvents LabelInfo As Label
    Friend WithEvents ButtonOK As Button

    Public Sub New()
        Text = "About " & AppTitle
        Size = New Size(400, 200)
        StartPosition = FormStartPosition.CenterParent
        Dim info = My.Application.Info
        LabelInfo = New Label With {.Dock = DockStyle.Fill, .Text = AppTitle & vbNewLine & "Version " & info.Version.ToString() &
            vbNewLine & info.Copyright & vbNewLine & info.Description}
        ButtonOK = New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Controls.Add(LabelInfo)
        Controls.Add(ButtonOK)
        AcceptButton = ButtonOK
    End Sub
End Class
End Namespace
