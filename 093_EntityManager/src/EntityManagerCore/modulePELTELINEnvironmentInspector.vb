Namespace EntityManagerCore

Module modulePELTELINEnvironmentInspector


    ''' <summary>
    ''' Modal, unlike the editors: this blocks until the inspector is closed.
    ''' </summary>
    Public Sub ShowPELTELINEnvironment()
        Dim form As New formPELTELINEnvironmentInspector()
        form.ShowDialog()
    End Sub

End Module
End Namespace
