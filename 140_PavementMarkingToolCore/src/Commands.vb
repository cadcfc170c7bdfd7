' Registers two AutoCAD commands. PavMrkTool opens the pavement marking window as a modeless
' window, and GetXD lists the extended data attached to an entity the user picks. A shared flag
' keeps PavMrkTool from opening a second window while one is recorded as running.
Imports autoCADApplication = Autodesk.AutoCAD.ApplicationServices.Core.Application

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Partial Public Class Commands
    ''' <summary>
    ''' Shared rather than per instance, so the check holds across every Commands instance. While it
    ''' is True, further runs of PavMrkTool do nothing.
    ''' </summary>
    Public Shared IsWindowRunning As Boolean = False

    <CommandMethod("PavMrkTool", CommandFlags.Modal)> _
    Public Sub ShowDialog()
        Try
            If Not IsWindowRunning Then
                ' The flag is set only after the window opens, so a failure leaves it False and
                ' the next run tries again. Both catch blocks report the error in an alert.
                autoCADApplication.ShowModelessWindow(New PavementMarkingWindow)
                IsWindowRunning = True
            End If
        Catch cex As Autodesk.AutoCAD.Runtime.Exception
            autoCADApplication.ShowAlertDialog("PavMrkTool could not open: " & cex.Message)

        Catch ex As System.Exception
            autoCADApplication.ShowAlertDialog("PavMrkTool could not open: " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Opens the picked entity for read and writes each XData TypedValue to the command line with
    ''' its zero-based index, type code and value. A cancelled pick writes nothing.
    ''' </summary>
    <CommandMethod("GetXD")> _
    Public Sub GetXData()
        Dim entityXData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = Nothing

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = autoCADApplication.DocumentManager.MdiActiveDocument
        Dim editor As Editor = doc.Editor
        Dim entityOptions As PromptEntityOptions = New PromptEntityOptions(vbCrLf & "Select entity: ")
        ' No filter is set on the options, so any entity type can be picked.
        Dim entityResult As PromptEntityResult = editor.GetEntity(entityOptions)
        If entityResult.Status = PromptStatus.OK Then
            Using tran As Transaction = doc.TransactionManager.StartTransaction
                entityXData = tran.GetObject(entityResult.ObjectId, OpenMode.ForRead).XData
                If entityXData Is Nothing Then
                    editor.WriteMessage(vbCrLf & "Entity does not hav XData attached.")
                    ' Returning inside the Using block still disposes the transaction.
                    Return
                End If
                Dim i As Integer = 0
                Dim entityXDataEnumerator As ResultBufferEnumerator = entityXData.GetEnumerator
                Do While entityXDataEnumerator.MoveNext
                    Dim typedValue As Autodesk.AutoCAD.DatabaseServices.TypedValue = entityXDataEnumerator.Current
                    editor.WriteMessage("{0}TypedValue {1} - type: {2}, value: {3}", New Object() {vbCrLf, i, typedValue.TypeCode, typedValue.Value})
                    i = (i + 1)
                Loop
                entityXData.Dispose()
            End Using
        End If
    End Sub

End Class
