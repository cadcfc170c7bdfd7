' Shared helpers for Civil 3D alignments and selection sets: one lists alignment names for
' display, one finds an alignment by name, and one unhighlights a selection. Both alignment
' helpers read the alignment ids of the active Civil document. They open each one for read in a
' transaction on the active drawing's database.
Imports System.Windows.Controls

Imports Autodesk
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports autoCADApplication = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil

Public Class Utilities
    Public Shared Function GetListOfAlignmentNames() As List(Of String)
        Dim db As Database = autoCADApplication.DocumentManager.MdiActiveDocument.Database
        Dim civ3Doc As CivilDocument = CivilApplication.ActiveDocument
        Dim alnIDs As ObjectIdCollection
        Dim alignmentNames As New List(Of String)
        ' "None" is always the first entry, so a drawing without alignments still yields a
        ' one-item list. The names follow in the order GetAlignmentIds gives them.
        alignmentNames.Add("None")

        Using tr As Transaction = db.TransactionManager.StartTransaction
            alnIDs = civ3Doc.GetAlignmentIds
            For Each id As ObjectId In alnIDs
                Dim alnEnt As Autodesk.Civil.DatabaseServices.Alignment = tr.GetObject(id, OpenMode.ForRead)
                alignmentNames.Add(alnEnt.Name)
            Next
        End Using

        Return alignmentNames
    End Function

    ''' <summary>
    ''' Returns Nothing when no alignment matches. The name must not be Nothing, because ToLower is
    ''' called on it. The alignment is opened for read outside any transaction, so the caller
    ''' disposes it to close it.
    ''' </summary>
    Public Shared Function GetAlignmentByName(ByVal name As String) As Alignment
        Dim db As Database = autoCADApplication.DocumentManager.MdiActiveDocument.Database
        Dim civ3Doc As CivilDocument = CivilApplication.ActiveDocument
        Dim alignment As Alignment = Nothing
        Dim alignmentId As ObjectId = ObjectId.Null

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim alnIDs As ObjectIdCollection = civ3Doc.GetAlignmentIds
            For Each id As ObjectId In alnIDs
                Dim evalignment As Alignment = tr.GetObject(id, OpenMode.ForRead)
                ' The match ignores case: "Main" and "MAIN" both lower to "main". When names
                ' differ only in case, the first alignment in id order wins.
                If name.ToLower = evalignment.Name.ToLower Then
                    alignmentId = id
                    Exit For
                End If
            Next
            ' Only the id leaves the transaction, not the object read inside it. The matching
            ' alignment is reopened below by that id.
            tr.Commit()
        End Using

        If Not alignmentId.IsNull Then
            alignment = CType(alignmentId.Open(OpenMode.ForRead), Alignment)
        End If

        Return alignment

    End Function

    ''' <summary>
    ''' Unhighlights the entities of a selection set picked in multiple mode; erased ones are passed over.
    ''' </summary>
    Public Shared Sub UnhighlightSelectionSet(tr As Transaction, selSet As SelectionSet)
        If selSet Is Nothing Then Exit Sub
        For Each item As SelectedObject In selSet
            ' Erased objects are checked first because GetObject throws for an erased id unless it
            ' is asked to open erased objects.
            If item IsNot Nothing AndAlso Not item.ObjectId.IsErased Then
                Dim ent As AutoCAD.DatabaseServices.Entity = tr.GetObject(item.ObjectId, OpenMode.ForRead)
                If ent IsNot Nothing Then ent.Unhighlight()
            End If
        Next
    End Sub
End Class
