' Writes and clears extended entity data (XData) on drawing objects, each call inside its own
' document lock and transaction. CopyResultBufferToXData first registers application names through
' AddRegAppTableRecord, then gives every listed object the same result buffer. RemoveXData clears
' data for each named application. Both functions set their result to True only after the loop
' finishes. Their Finally blocks commit only then, so an exception leaves the transaction
' uncommitted and its changes are discarded when it is disposed.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Public Class XData
    Public Const RegAppName As String = "ZalroRa"
    ''' <summary>
    ''' Updated before each object is opened, so after an exception it still holds the id of the
    ''' object being written.
    ''' </summary>
    Private CurrentObjectID As ObjectId = Nothing

#Region "Add XData"

    ''' <summary>
    ''' Add the result buffer as XData to each of the given objects.
    ''' </summary>
    Public Function CopyResultBufferToXData(ByVal rb As ResultBuffer, ByVal ObjectIDs() As ObjectId, _
                                                   Optional ByVal doc As Document = Nothing) As Boolean

        ' Stays False unless every object is written; the Finally block relies on it to decide
        ' whether to commit.
        CopyResultBufferToXData = False
        If doc Is Nothing Then doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Using AcDoc As DocumentLock = doc.LockDocument()
            Using AcTran As Transaction = doc.TransactionManager.StartTransaction()

                Try
                    'Add AppID to RegAppTable
                    AddRegAppTableRecord(AcTran, doc)
                    ' XData must name a registered application, so the names are registered first,
                    ' within this same transaction.
                    For Each objID As ObjectId In ObjectIDs

                        CurrentObjectID = objID
                        'Open the entity for write
                        Dim AcEntity As DBObject = AcTran.GetObject(objID, OpenMode.ForWrite)
                        'Add XData
                        AcEntity.XData = rb
                    Next
                    CopyResultBufferToXData = True

                Finally
                    ' For example, if the third of five ids fails to open, the result is still
                    ' False, and none of the five objects keep new XData.
                    If CopyResultBufferToXData Then AcTran.Commit()

                End Try
            End Using
        End Using

    End Function
#End Region

    ''' <summary>
    ''' Add AppID to RegAppTable
    ''' </summary>
    Sub AddRegAppTableRecord(ByVal civilTransaction As Transaction, ByVal civilDocument As Document)
        Try
            ' Each name is added only if the table lacks it, so repeated calls add nothing twice.
            Dim plApps() As String = New String() {RegAppName, "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters"}
            Dim appTable As RegAppTable = DirectCast(civilTransaction.GetObject(civilDocument.Database.RegAppTableId, _
                                                                                OpenMode.ForRead, False), RegAppTable)

            For Each plApp As String In plApps
                If Not appTable.Has(plApp) Then
                    ' The table is opened for read and upgraded to write only when a record must
                    ' be added.
                    appTable.UpgradeOpen()
                    Dim appTblrec As New RegAppTableRecord
                    appTblrec.Name = plApp
                    appTable.Add(appTblrec)
                    ' Ties the new record to the transaction, so it commits or rolls back together
                    ' with the XData writes.
                    civilTransaction.AddNewlyCreatedDBObject(appTblrec, True)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Rethrown so that the caller's Finally sees a False result and skips the commit.
            Throw ex
        Catch ex As System.SystemException
            Throw ex
        End Try
    End Sub

#Region "Remove XData"

    ''' <summary>
    ''' Remove XData from particular item
    ''' </summary>
    Public Function RemoveXData(ByVal sDBObjectId As ObjectId, ByVal doc As Document, _
                               Optional ByVal RegAppNameCol As Object = Nothing) As Boolean
        RemoveXData = False
        Dim plApps() As String = New String() {RegAppName}
        ' The argument replaces the default list rather than adding to it, and it must convert to
        ' a String array.
        If Not RegAppNameCol Is Nothing Then plApps = RegAppNameCol
        Using AcDoc As DocumentLock = doc.LockDocument()
            Using AcTran As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    ' Opened as an Entity, so the id must refer to an entity rather than some
                    ' other database object.
                    Dim Item As Entity = AcTran.GetObject(sDBObjectId, OpenMode.ForWrite, False)
                    For Each sAPPName As String In plApps
                        If Not Item.GetXDataForApplication(sAPPName) Is Nothing Then
                            Dim AcResultBufferItem As New ResultBuffer
                            ' A buffer that holds only the application name clears that
                            ' application's data and leaves other applications' XData on the
                            ' object in place.
                            AcResultBufferItem.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, sAPPName))
                            Item.XData = AcResultBufferItem
                        End If
                    Next
                    RemoveXData = True
                Finally
                    ' Commits only when the loop finished; a failure leaves the object's XData
                    ' unchanged.
                    If RemoveXData Then AcTran.Commit()
                End Try
            End Using
        End Using

    End Function
#End Region

End Class
