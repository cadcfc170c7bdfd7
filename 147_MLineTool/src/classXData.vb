' Writes, clears and rewrites extended entity data (XData) under registered application names.
' CopyResultBufferToXData and RemoveXData each lock a document and run one transaction, committing
' only after their loop completes. AddRegAppTableRecord must run inside such a transaction before
' XData is written, because AutoCAD rejects XData under an unregistered application name.
' UpdateXData works on a buffer in memory, rewriting its alignment-name entries.
#Region "Imports"
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
#End Region

Public Class classXData
    Public Const RegAppName = "ZalroRa"
    ''' <summary>
    ''' Set to each object id as it is written, so after a failure it holds the id being processed.
    ''' </summary>
    Private CurrentObjectID As New ObjectId

#Region "Methods"

    ''' <summary>
    ''' When doc is omitted, the active document is used.
    ''' </summary>
    Public Function CopyResultBufferToXData(rb As ResultBuffer, ObjectIDs() As ObjectId, Optional doc As Document = Nothing) As Boolean
        Dim updateSuccess As Boolean = False
        If doc Is Nothing Then
            doc = Application.DocumentManager.MdiActiveDocument
        End If

        Using acAppDoc As DocumentLock = doc.LockDocument
            Using ctx As Transaction = doc.TransactionManager.StartTransaction
                Try
                    AddRegAppTableRecord(ctx, doc)

                    For Each ObjectId As ObjectId In ObjectIDs
                        CurrentObjectID = ObjectId
                        ' Every object gets the same buffer, which replaces its existing data for
                        ' the applications named in that buffer.
                        ctx.GetObject(ObjectId, OpenMode.ForWrite).XData = rb
                    Next

                    updateSuccess = True
                Finally
                    ' The commit runs only when every object was written; otherwise the
                    ' transaction is aborted on dispose and no object keeps new xdata.
                    If updateSuccess Then ctx.Commit()
                End Try
            End Using
        End Using
        Return updateSuccess
    End Function

    Public Function RemoveXData(sDBObjectId As ObjectId, doc As Document, Optional RegAppNameCol As Object = Nothing) As Boolean
        Dim removeSuccess As Boolean = False
        Dim theRegAppCol() As String = {RegAppName}
        If RegAppNameCol IsNot Nothing Then
            ' A supplied value must be a String array; otherwise the cast throws before anything
            ' is opened.
            theRegAppCol = CType(RegAppNameCol, String())
        End If

        Using acAppDoc As DocumentLock = doc.LockDocument
            Using ctx As Transaction = doc.TransactionManager.StartTransaction
                Try
                    Dim ent As Entity = CType(ctx.GetObject(sDBObjectId, OpenMode.ForWrite, False), Entity)
                    For Each regAppNameStr As String In theRegAppCol
                        Dim xd As ResultBuffer = ent.GetXDataForApplication(regAppNameStr)
                        If Not xd Is Nothing Then
                            Dim rbx As New ResultBuffer
                            ' A buffer holding only the 1001 application name clears that
                            ' application's XData and leaves other applications' data in place.
                            rbx.Add(New TypedValue(1001, regAppNameStr))
                            ent.XData = rbx
                        End If
                    Next
                    ' Also set when no listed application had data, so True does not mean anything
                    ' was removed.
                    removeSuccess = True
                Finally
                    If removeSuccess Then ctx.Commit()
                End Try
            End Using
        End Using
        Return removeSuccess
    End Function

    Public Sub AddRegAppTableRecord(civilTransaction As Transaction, civilDocument As Document)
        Try
            ' All three names are registered in one call, so later writes under any of them are
            ' accepted.
            Dim sRegAppNames() As String = {RegAppName, "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters"}
            Dim pRegAppTbl As RegAppTable = CType(civilTransaction.GetObject(civilDocument.Database.RegAppTableId, OpenMode.ForRead, False), RegAppTable)
            For Each sRegAppName As String In sRegAppNames
                If (Not pRegAppTbl.Has(sRegAppName)) Then
                    ' The table is reopened for write only when a name is missing, so a drawing
                    ' that already has every name is left unmodified.
                    pRegAppTbl.UpgradeOpen()
                    Dim pRegAppTblRcd As RegAppTableRecord = New RegAppTableRecord
                    pRegAppTblRcd.Name = sRegAppName
                    pRegAppTbl.Add(pRegAppTblRcd)
                    ' The new record joins the transaction, so it is committed or discarded along
                    ' with it.
                    civilTransaction.AddNewlyCreatedDBObject(pRegAppTblRcd, True)
                End If
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw ex
        Catch sysex As SystemException
            Throw sysex
        End Try
    End Sub

    ''' <summary>
    ''' Adds a value to an Entity XData buffer
    ''' </summary>
    ''' <returns>ResultBuffer</returns>
    Public Function UpdateXData(rb As ResultBuffer, alignName As String) As ResultBuffer
        Dim entityManager = Application.DocumentManager
        Dim document = entityManager.MdiActiveDocument
        Dim database = document.Database

        Using ctx As Transaction = database.TransactionManager.StartTransaction()
            Dim newTypeValueCollection As New List(Of TypedValue)

            Dim rbe As ResultBufferEnumerator = rb.GetEnumerator
            While rbe.MoveNext
                Dim tvx As TypedValue = rbe.Current
                ' Any entry whose text contains "alignmentname", in any case, becomes a 1000
                ' string entry. Other entries are copied with their own type codes.
                If tvx.Value.ToString.ToLower.Contains("alignmentname") Then
                    ' Example: "Main" yields "AlignmentName=Main", and Nothing yields
                    ' "AlignmentName=".
                    If alignName IsNot Nothing And alignName IsNot String.Empty Then
                        newTypeValueCollection.Add(New TypedValue(1000, "AlignmentName=" & alignName))
                    Else
                        newTypeValueCollection.Add(New TypedValue(1000, "AlignmentName="))
                    End If
                Else
                    newTypeValueCollection.Add(New TypedValue(tvx.TypeCode, tvx.Value))
                End If
            End While
            ' A new buffer is returned and the caller's buffer is only enumerated. The transaction
            ' touches no database object.
            rb = New ResultBuffer(newTypeValueCollection.ToArray)

            ctx.Commit()
        End Using

        Return rb
    End Function

#End Region
End Class
