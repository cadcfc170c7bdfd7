' Shows the PELTELIN environment inspector form modally and disposes it when it closes.
Namespace EntityManagerCore

Module modulePELTELINEnvironmentInspector


    Public Sub ShowPELTELINEnvironment()
        Using form As New formPELTELINEnvironmentInspector()
            form.ShowDialog()
        End Using
    End Sub

End Module
End Namespace
