' Writes and clears extended entity data, with each operation inside its own document lock and
' transaction. CopyResultBufferToXData first registers application names through
' AddRegAppTableRecord, because XData can only name registered applications, and then assigns one
' result buffer to every object. RemoveXData clears the data of the listed applications. Both
' methods return True only after a commit.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Public Class XData
    Public Const RegAppName = "ZalroRa"
    ''' <summary>
    ''' Updated on each loop pass, so after a failed copy it holds the last object attempted.
    ''' </summary>
    Dim CurrentObjectID As ObjectId = New ObjectId()
    ''' <summary>
    ''' Copy the provided result buffer to the requested objects
    ''' </summary>
    ''' <param name="rb"></param>
    ''' <param name="ObjectIDs"></param>
    ''' <param name="doc"></param>
    ''' <returns type="boolean">True if added entity xdata completed</returns>
    Public Function CopyResultBufferToXData(ByVal rb As ResultBuffer, ByVal ObjectIDs As ObjectId(), Optional ByVal doc As Document = Nothing) As Boolean
        Dim bSuccess As Boolean = False
        ' Without doc, the active document is used.
        If doc Is Nothing Then doc = Application.DocumentManager.MdiActiveDocument
        Using docLock As DocumentLock = doc.LockDocument()
            Using tr As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    ' Registration shares the transaction, so the new names are kept or discarded
                    ' together with the XData.
                    AddRegAppTableRecord(tr, doc)
                    For Each Id As ObjectId In ObjectIDs
                        CurrentObjectID = Id
                        Dim dObj As DBObject = tr.GetObject(Id, OpenMode.ForWrite)
                        ' Every object gets the same buffer, and the assignment replaces data only
                        ' for the application names that the buffer contains.
                        dObj.XData = rb
                    Next
                    bSuccess = True
                Finally
                    ' Commits only when every object was written; after a failure no object keeps
                    ' its new XData.
                    If bSuccess Then tr.Commit()
                End Try
            End Using
        End Using
        Return bSuccess
    End Function

    ''' <summary>
    ''' Register the custom application in the Database.
    ''' </summary>
    ''' <param name="civilTransaction"></param>
    ''' <param name="civilDocument"></param>
    Public Sub AddRegAppTableRecord(ByVal civilTransaction As Transaction, ByVal civilDocument As Document)
        Try
            ' Two more names are registered besides RegAppName, so buffers that name them can also
            ' be written.
            Dim appNames() As String = {RegAppName, "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters"}
            Dim acReg As RegAppTable = DirectCast(civilTransaction.GetObject(civilDocument.Database.RegAppTableId,
                                         OpenMode.ForRead, False), RegAppTable)
            For Each a As String In appNames
                If Not acReg.Has(a) Then
                    ' The table is opened for write only when a name is missing, so an up-to-date
                    ' table is not modified.
                    acReg.UpgradeOpen()
                    Dim acRegAppTblRec As New RegAppTableRecord With {
                    .Name = a
                }
                    acReg.Add(acRegAppTblRec)
                    civilTransaction.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                End If
            Next

        Catch exp As Autodesk.AutoCAD.Runtime.Exception
            ' Both handlers rethrow unchanged, so the caller's transaction decides what is kept.
            Throw
        Catch sysExc As System.SystemException
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' When RegAppNameCol is given, it must be a String array. An id that is not an Entity throws
    ''' before any commit.
    ''' </summary>
    Public Function RemoveXData(ByVal sDBObjectId As ObjectId, ByVal doc As Document, Optional ByVal RegAppNameCol As Object = Nothing) As Boolean
        Dim bSuccess As Boolean = False
        Dim appNames() As String = {RegAppName}
        If RegAppNameCol IsNot Nothing Then
            appNames = CType(RegAppNameCol, String())
        End If
        Using docLock As DocumentLock = doc.LockDocument()
            Using tr As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    Dim oEnt As Entity = CType(tr.GetObject(sDBObjectId, OpenMode.ForWrite, False), Entity)
                    For Each appName As String In appNames
                        ' Only applications that already have data are cleared. For example, for
                        ' names {A, B} where only B has data, a single buffer naming B is written.
                        If oEnt.GetXDataForApplication(appName) IsNot Nothing Then
                            Dim rb As New ResultBuffer
                            ' A 1001 name with no values after it clears that application's XData
                            ' when assigned.
                            rb.Add(New TypedValue(1001, appName))
                            oEnt.XData = rb
                        End If
                    Next
                    bSuccess = True
                Finally
                    If bSuccess Then tr.Commit()
                End Try
            End Using
        End Using
        Return bSuccess
    End Function

End Class
