''' <summary>
''' About box of the pay item editors: the program's title, version and description.
''' </summary>
Public Class formAbout
    Inherits Form

    Friend WithEvents LabelInfo As New Label
    Friend WithEvents ButtonOK As New Button

    Public Sub New()
        ' The entry assembly is the program that was started, so the box describes that program;
        ' when there is none, the assembly holding this form is used instead.
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        If asm Is Nothing Then asm = Reflection.Assembly.GetExecutingAssembly()
        Dim name As Reflection.AssemblyName = asm.GetName()
        Text = "About " & name.Name
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 130)
        LabelInfo.SetBounds(12, 12, 296, 70)
        LabelInfo.Text = name.Name & Environment.NewLine & "Version " & name.Version.ToString & Environment.NewLine & "Pay item database editor"
        ButtonOK.SetBounds(233, 95, 75, 23)
        ButtonOK.Text = "OK"
        ' Setting DialogResult lets a click on OK close the box without a Click handler.
        ButtonOK.DialogResult = DialogResult.OK
        ' Enter and Esc both close the box through the same button, with the same result.
        AcceptButton = ButtonOK
        CancelButton = ButtonOK
        Controls.Add(LabelInfo)
        Controls.Add(ButtonOK)
    End Sub

End Class
