' Prompts the user to pick one entity of a given DXF type and wraps the outcome in a
' classSelectedEntity. The type name becomes a single-entry selection filter, and ed.SelectObject
' does the prompting. Only the first object of a successful selection is opened. Any other status
' yields a result with no selected object, and Remove is copied from the selection result in both
' cases.
#Region "Imports"

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

#End Region


Namespace MLineTool
Public Class SelectionFilters
    Public Shared Function getEntitySelection(
      ByVal prompt As String,
      ByVal removePromptMsg As String,
      ByVal entTypeString As String,
      ByVal entInteractiveColor As Short,
      ByVal infoMessages As String,
      ByVal errorMessage As String,
      ByVal allowSelectionMethods As PromptSelectionOptions.SelectionMethodFlags
      ) As classSelectedEntity
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim theResult As classSelectedEntity = Nothing

        Dim acPSOpt As PromptSelectionOptions = New PromptSelectionOptions()

        'Allow for multiple red objects to be visible to the user

        Dim filters() As TypedValue
        ReDim filters(0)
        ' DxfCode.Start is group code 0, the entity type name, so a value such as "LINE" limits
        ' picks to that type.
        filters(0) = New TypedValue(DxfCode.Start, entTypeString)

        Dim filter As SelectionFilter = New SelectionFilter(filters)

        Dim selRes As PromptSelectionResult = ed.SelectObject(prompt, removePromptMsg, errorMessage, infoMessages, filter, entInteractiveColor, allowSelectionMethods)

        If (selRes.Status = PromptStatus.OK) Then
            theResult = New classSelectedEntity
            theResult.Remove = selRes.Remove
            Using tx As Transaction = db.TransactionManager.StartTransaction()
                ' Only the first selected item is kept. TryCast leaves the result Nothing when the
                ' object is not an Entity.
                Dim ent As Entity = TryCast(tx.GetObject(selRes.Value.Item(0).ObjectId, OpenMode.ForRead), Entity)
                theResult.SelectedObject = ent
                tx.Commit()
            End Using

        Else
            theResult = New classSelectedEntity
            theResult.Remove = selRes.Remove
            theResult.SelectedObject = CType(Nothing, DBObject)
        End If

        Return theResult
    End Function
End Class
End Namespace
