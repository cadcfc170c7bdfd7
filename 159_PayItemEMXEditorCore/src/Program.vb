''' <summary>
''' Starts the EMX editor with its main form.
''' </summary>
Module Program

    <STAThread()>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New formMain)
    End Sub

End Module
