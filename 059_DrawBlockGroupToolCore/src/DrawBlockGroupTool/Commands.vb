' Registers the BlckGrp command, which opens a modeless DrawBlockGroupForm and sets a shared flag
' so that a repeated command opens no second window.
Imports Autodesk.AutoCAD.Runtime

Namespace DrawBlockGroupTool
Public Class Commands
    Public Shared IsWindowRunning As Boolean = False
    <CommandMethod("BlckGrp")> Public Sub ShowDialog()
        Try
            If Not Commands.IsWindowRunning Then
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(New DrawBlockGroupForm())
                ' The flag is set only after the dialog is shown, so a failed show leaves it
                ' False.
                Commands.IsWindowRunning = True
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("Error occured - " & ex.Message)
        Catch ex As System.Exception
            MessageBox.Show("Error occured - " & ex.Message)
        End Try

    End Sub


End Class
End Namespace
