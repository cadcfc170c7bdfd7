' Wraps an entity prompt so that a PromptForEntityEnding handler is attached only while the prompt
' runs. It returns the picked object opened for read in the caller's transaction.
Imports Autodesk.AutoCAD.DatabaseServices
Imports AcApplication = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.ApplicationServices

Partial Public Class PromptForEntityEndingEventHandler
    Public Shared Function GetEntity(ByVal doc As Document, ByVal civilTran As Transaction, ByVal message As String) As DBObject

        Dim pickedObject As DBObject = Nothing

        Try

            AddHandler doc.Editor.PromptForEntityEnding, AddressOf OnPromptForEntityEnding

            Dim entOpts As New Autodesk.AutoCAD.EditorInput.PromptEntityOptions(vbCrLf + message)
            Dim entRes As Autodesk.AutoCAD.EditorInput.PromptEntityResult
            entRes = doc.Editor.GetEntity(entOpts)

            ' A cancelled or failed pick returns Nothing, and so does any exception caught below.
            If entRes.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                Return Nothing
            Else
                pickedObject = civilTran.GetObject(entRes.ObjectId, OpenMode.ForRead)
            End If

            Return pickedObject
        Catch ex As System.Exception

            Return Nothing
        Finally
            ' The Finally block detaches the handler on every path, including the early Return and
            ' exceptions, so the handler is not left attached after the call.
            RemoveHandler doc.Editor.PromptForEntityEnding, AddressOf OnPromptForEntityEnding

        End Try
    End Function

End Class
