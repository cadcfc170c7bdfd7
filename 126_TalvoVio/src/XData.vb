' Writes and strips extended data (xdata) on drawing objects under registered application names.
' CopyResultBufferToXData first ensures the application names are registered through
' AddRegAppTableRecord, then assigns one ResultBuffer to each given object in a single
' transaction. RemoveXData clears the data of one or more application names from a single entity.
' Both methods lock the document and commit only when their whole loop finishes.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices

Public Class XData

    ''' <summary>
    ''' Default name for RemoveXData and one of the names that AddRegAppTableRecord registers.
    ''' </summary>
    Public Const RegAppName As String = "ZalroRa" 'the reg app to attach xdata records to

    ''' <summary>
    ''' Set to each object id as it is written, so after a failure it holds the id of the object
    ''' being processed.
    ''' </summary>
    Private CurrentObjectID As ObjectId = New Autodesk.AutoCAD.DatabaseServices.ObjectId

    Public Function CopyResultBufferToXData(ByVal rb As ResultBuffer,
                             ObjectIDs() As Autodesk.AutoCAD.DatabaseServices.ObjectId,
                             Optional ByVal doc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing) As Boolean

        Dim bRet As Boolean = False

        ' Without a document, the active one is used.
        If doc Is Nothing Then doc = Core.Application.DocumentManager.MdiActiveDocument
        Using doc.LockDocument
            Using trans As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    'add the reg app name

                    AddRegAppTableRecord(trans, doc)

                    For Each objID As ObjectId In ObjectIDs

                        CurrentObjectID = objID

                        Dim target As DBObject = trans.GetObject(objID, OpenMode.ForWrite)
                        ' Every object gets the same buffer. An empty ObjectIDs array skips the
                        ' loop and still commits the registrations.
                        target.XData = rb
                    Next

                    bRet = True
                Finally
                    ' The commit runs only when every object was written; otherwise the
                    ' transaction is aborted on dispose and no object keeps new xdata.
                    If bRet Then trans.Commit()
                End Try
            End Using
        End Using

        Return bRet
    End Function

    Public Function RemoveXData(sDBObjectId As Autodesk.AutoCAD.DatabaseServices.ObjectId, doc As Autodesk.AutoCAD.ApplicationServices.Document,
                                Optional ByVal RegAppNameCol As Object = Nothing) As Boolean

        'sDBObjectId - the object ID of the autocad object to remove the extended data from
        'doc - the autocad document
        'RegAppNameCol - the list of registered apps names, example {"TestApp1","TestApp2"}

        Dim bRet As Boolean = False

        ' Without RegAppNameCol, only this class's name is cleared. A supplied value must be a
        ' String array, or the conversion fails.
        Dim ListRegAppName As String() = {XData.RegAppName}
        If RegAppNameCol IsNot Nothing Then
            ListRegAppName = CType(RegAppNameCol, String())
        End If

        Using doc.LockDocument
            Using trans As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    ' Erased objects are not opened, and the object must be an Entity. A buffer
                    ' holding only the 1001 application-name entry empties that application's data
                    ' and leaves other applications' xdata in place.
                    Dim dbobj As Entity = trans.GetObject(sDBObjectId, OpenMode.ForWrite, False)
                    For Each RegAppNme As String In ListRegAppName
                        If dbobj.GetXDataForApplication(RegAppNme) IsNot Nothing Then
                            Dim rb As ResultBuffer = New ResultBuffer
                            rb.Add(New TypedValue(1001, RegAppNme))
                            dbobj.XData = rb
                        End If
                    Next

                    bRet = True

                Finally
                    If bRet Then trans.Commit()
                End Try
            End Using
        End Using

        Return bRet
    End Function
    Public Sub AddRegAppTableRecord(civilTransaction As Transaction,
                                    civilDocument As Autodesk.AutoCAD.ApplicationServices.Document)
        Try
            Dim sNames As String() = {XData.RegAppName, "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters"}

            ' The table is opened for read and upgraded only when a name is missing, so nothing is
            ' written when all three names already exist.
            Dim regAppTbl As RegAppTable = civilTransaction.GetObject( _
                                           civilDocument.Database.RegAppTableId, _
                                           OpenMode.ForRead, False)

            For Each regAppName As String In sNames

                If regAppTbl.Has(regAppName) = False Then
                    regAppTbl.UpgradeOpen()

                    Dim regAppTblRcd As RegAppTableRecord = _
                        New RegAppTableRecord()
                    regAppTblRcd.Name = regAppName

                    regAppTbl.Add(regAppTblRcd)
                    civilTransaction.AddNewlyCreatedDBObject( _
                        regAppTblRcd, True)
                End If


            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw ex
        Catch ex As System.SystemException
            Throw ex
        End Try
    End Sub
End Class
