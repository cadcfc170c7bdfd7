' Defines the AutoCAD command BlckGrp, which opens a DrawBlockGroupForm as a modeless dialog. A
' shared flag stops a second window from opening while it stays True. Any error is shown in a
' message box.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Namespace DrawBlockGroupTool
        Public Class Commands
            ''' <summary>
            ''' Shared by every run of the command; while True, BlckGrp opens nothing.
            ''' </summary>
            Public Shared IsWindowRunning As Boolean = False

            <CommandMethod("BlckGrp")> _
            Public Sub ShowDialog()
                Try

                    If Commands.IsWindowRunning = False Then
                        Dim OutputDialog As New DrawBlockGroupForm
                        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(OutputDialog)
                        ' Set only after ShowModelessDialog returns without throwing, so a failed
                        ' show leaves the command able to try again.
                        Commands.IsWindowRunning = True
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    System.Windows.Forms.MessageBox.Show("Error occured - " + ex.Message)
                Catch ex As System.Exception
                    System.Windows.Forms.MessageBox.Show("Error occured - " + ex.Message)
                End Try
            End Sub

        End Class
End Namespace
