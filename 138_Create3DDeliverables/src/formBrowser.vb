' Loads the HTML help page into the embedded web browser when the form opens. It tries a
' Support\Help folder above the application directory first, then a Help folder inside it, and
' shows a message box if neither file exists or an error occurs.
Imports System.IO

Public Class formBrowser

    Private Sub formBrowser_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim LocalFile As String = My.Application.Info.DirectoryPath + "\..\Support\Help\Create3DDeliverables.html"

        Dim HelpFile As New IO.FileInfo(IO.Path.Combine(New String() {LocalFile}))
        Try
            If HelpFile.Exists Then
                ' FullName resolves the ".." segment to an absolute path before it becomes a file
                ' URL.
                WebBrowser1.Navigate("file:///" & HelpFile.FullName)
            Else
                LocalFile = My.Application.Info.DirectoryPath + "\Help\Create3DDeliverables.html"
                HelpFile = New IO.FileInfo(IO.Path.Combine(New String() {LocalFile}))
                If HelpFile.Exists Then
                    WebBrowser1.Navigate("file:///" & HelpFile.FullName)
                Else
                    MsgBox("Help file not found, " & HelpFile.FullName & ".")
                End If
            End If

        Catch ex As Exception
            MsgBox("Error: Opening help file. Reason: " & ex.Message)
        End Try


    End Sub

End Class
