' Defines the MLT command, which opens the MLine Tool form as a modeless window. The shared
' IsWindowRunning flag stops a second window from opening, and nothing in this class sets it back
' to False.
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Runtime

Namespace MLineTool
Public Class Commands

    Private lnTypeCount As Integer = 0
    Public Shared IsWindowRunning As Boolean = False
    <CommandMethod("MLT")>
    Sub ShowMLTDialog()
        Try
            If Not IsWindowRunning Then
                Dim win As New formMLine
                ShowModelessDialog(win)
                ' The flag is set only after the dialog shows. If ShowModelessDialog throws, it
                ' stays False and the next MLT tries again.
                IsWindowRunning = True
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("An error occured in the MLine Tool form: " & ex.Message)
        Catch ex As System.Exception
            MessageBox.Show("An error occured in the MLine Tool form: " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
