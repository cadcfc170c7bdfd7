' Registers the MLT command, which opens the MLine form as a modeless dialog; a shared flag stops
' repeat calls from opening a second copy.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices


Namespace MLineTool
Public Class Commands
    Public Shared IsWindowRunning As Boolean = False
    Dim lnTypeCount As Integer = 0

    <CommandMethod("MLT")>
    Public Sub ShowMLTDialog()

        Try
            If Not IsWindowRunning Then
                Application.ShowModelessDialog(New formMLine)
                ' The flag is set only after the dialog call returns, and nothing in this class
                ' resets it.
                IsWindowRunning = True
            End If
        Catch aex As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.Forms.MessageBox.Show("An error occured in the MLine Tool form: " & aex.Message)
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("An error occured in the MLine Tool form: " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
