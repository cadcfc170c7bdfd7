Namespace EntityManagerCore
''' <summary>The readme (written here; the project named it and declared it nowhere): the palette's commands and
''' the files it reads, from the configured paths.</summary>
Public Class formReadme
    Inherits Form

    Friend WithEvents TextBoxReadme As TextBox
    Friend WithEvents ButtonOK As Button

    Public Sub New()
        Text = AppTitle & " - Readme"
        Size = New Size(600, 400)
        StartPosition = FormStartPosition.CenterParent
        Dim commands As New List(Of String)
        ' Only Main's public methods are scanned; each CommandMethod attribute adds its global
        ' name, so a method carrying two attributes lists two commands, in the order reflection
        ' returns them.
        For Each m As Reflection.MethodInfo In GetType(Main).GetMethods()
            For Each a As Autodesk.AutoCAD.Runtime.CommandMethodAttribute In m.GetCustomAttributes(GetType(Autodesk.AutoCAD.Runtime.CommandMethodAttribute), False)
                commands.Add(a.GlobalName)
            Next
        Next
        ' Shows the configured paths as they stand when the form is built.
        TextBoxReadme = New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical,
            .Text = "Commands:" & vbNewLine & String.Join(vbNewLine, commands) & vbNewLine & vbNewLine &
                    "Pay item database: " & PELTELINDatabaseFile & vbNewLine & "AEC database: " & FDOTAECDatabaseFile & vbNewLine &
                    "Reference guide: " & ZalroRaReferenceGuide}
        ButtonOK = New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        ' Adding the Fill box before the bottom-docked button lets WinForms dock the button first,
        ' so the box fills only the space left above it.
        Controls.Add(TextBoxReadme)
        Controls.Add(ButtonOK)
        AcceptButton = ButtonOK
    End Sub
End Class
End Namespace
