' Writes, clears and rewrites the extended entity data that the tool attaches to drawing objects.
' Each method that writes opens its own document lock and transaction and commits only when every
' step succeeds. CopyResultBufferToXData first registers the application names through
' AddRegAppTableRecord inside the same transaction. UpdateXData only rebuilds a buffer in memory,
' ready to be passed to CopyResultBufferToXData.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Public Class classXData
    ''' <summary>
    ''' The default application name that RemoveXData clears and that AddRegAppTableRecord
    ''' registers.
    ''' </summary>
    Public Const RegAppName As String = "ZalroRa"
    ''' <summary>
    ''' Set before each object opens, so after a failure it holds the id of the object that failed.
    ''' </summary>
    Dim CurrentObjectID As ObjectId = New ObjectId
    ''' <summary>
    ''' Assigns the same buffer to every object. The buffer's first value must be the registered
    ''' application name. Returns True only when all objects were written. After a failure nothing
    ''' is committed, and the exception still propagates.
    ''' </summary>
    Public Function CopyResultBufferToXData(ByVal rb As ResultBuffer, ByVal ObjectIDs() As ObjectId,
                                            Optional ByVal doc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing) As Boolean
        CopyResultBufferToXData = False
        If doc Is Nothing Then doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        'Use this method instead of interface locking, as the interface method is non-Cancelable

        Using doclock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = doc.LockDocument()
            Using CurDocumentTransaction As Transaction = doc.TransactionManager.StartTransaction
                Try
                    ' The names are registered first, because AutoCAD rejects XData that refers to
                    ' an unregistered application name.
                    AddRegAppTableRecord(CurDocumentTransaction, doc)
                    For Each CurObjectID As ObjectId In ObjectIDs
                        CurrentObjectID = CurObjectID
                        Dim CurDBObject As DBObject = CurDocumentTransaction.GetObject(CurObjectID, OpenMode.ForWrite)
                        CurDBObject.XData = rb
                    Next
                    CopyResultBufferToXData = True

                Finally
                    ' An exception leaves the flag False, so the transaction is disposed
                    ' uncommitted and no object keeps a partial write.
                    If CopyResultBufferToXData Then CurDocumentTransaction.Commit()
                End Try
            End Using
        End Using

    End Function
    ''' <summary>
    ''' Clears data for each named application by assigning a buffer that holds only that name.
    ''' AutoCAD treats such a buffer as removal of that application's data.
    ''' </summary>
    Public Function RemoveXData(ByVal sDBObjectId As ObjectId, ByVal doc As Autodesk.AutoCAD.ApplicationServices.Document,
                            Optional ByVal RegAppNameCol As Object = Nothing) As Boolean
        Dim bRemoveXDataStatus = False
        Dim appNames As String() = {RegAppName}
        ' The optional argument must be a String array, or CType throws.
        If RegAppNameCol IsNot Nothing Then appNames = CType(RegAppNameCol, String())
        Dim riczObject As Entity
        Using CurDocLock = doc.LockDocument()
            Using CurDocumentTransaction As Transaction = doc.TransactionManager.StartTransaction
                Try
                    riczObject = CurDocumentTransaction.GetObject(sDBObjectId, OpenMode.ForWrite, False)
                    For Each sApp As String In appNames
                        If riczObject.GetXDataForApplication(sApp) IsNot Nothing Then
                            Dim rb As New ResultBuffer
                            rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, sApp))
                            riczObject.XData = rb
                        End If
                    Next
                    ' Returns True even when none of the names had data on the object.
                    bRemoveXDataStatus = True
                Finally
                    If bRemoveXDataStatus Then CurDocumentTransaction.Commit()
                End Try
            End Using
        End Using

        Return bRemoveXDataStatus
    End Function

    ''' <summary>
    ''' The caller's transaction owns the new records. They persist only if the caller commits that
    ''' transaction.
    ''' </summary>
    Public Sub AddRegAppTableRecord(ByVal civilTransaction As Transaction, ByVal civilDocument As Autodesk.AutoCAD.ApplicationServices.Document)
        Try

            Dim RegAppTableRecordList As String() = {RegAppName, "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters"}

            Dim pRegAppTbl As RegAppTable =
                CType(civilTransaction.GetObject(civilDocument.Database.RegAppTableId, OpenMode.ForRead, False), RegAppTable)


            '* add the reg apps to AutoCAD registered applications table *
            For Each CurRegApp As String In RegAppTableRecordList
                If Not pRegAppTbl.Has(CurRegApp) Then

                    ' The table is opened for write only when a name is missing, so a drawing that
                    ' already has all three names is never modified.
                    pRegAppTbl.UpgradeOpen()
                    Dim pRegAppTblRcd As New RegAppTableRecord
                    pRegAppTblRcd.Name = CurRegApp
                    pRegAppTbl.Add(pRegAppTblRcd)
                    civilTransaction.AddNewlyCreatedDBObject(pRegAppTblRcd, True)
                End If
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw ex
        Catch ex As System.SystemException
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns a copy of the buffer in which every value whose text contains "alignmentname", in
    ''' any case, is replaced by "AlignmentName=" plus the new name. All other values are copied as
    ''' they are, so "AlignmentName=Main" with "Ramp A" becomes "AlignmentName=Ramp A".
    ''' </summary>
    Public Function UpdateXData(rb As ResultBuffer, alignName As String) As ResultBuffer
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database

        'Start a transaction in the database
        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim updatedBuffer As New List(Of TypedValue)

            Dim enumerator = rb.GetEnumerator
            While enumerator.MoveNext
                Dim item = enumerator.Current
                If item.Value.ToString.ToLower.Contains("alignmentname") Then
                    If Not alignName Is Nothing And Not alignName Is String.Empty Then
                        updatedBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "AlignmentName=" & alignName))
                    Else
                        ' A Nothing name keeps the entry but leaves its value blank, as
                        ' "AlignmentName=".
                        updatedBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "AlignmentName="))
                    End If
                Else
                    updatedBuffer.Add(New TypedValue(item.TypeCode, item.Value))
                End If
            End While

            rb = New ResultBuffer(updatedBuffer.ToArray)

            tr.Commit()
        End Using

        Return rb
    End Function
End Class
