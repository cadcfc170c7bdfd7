' Reads, writes and removes AutoCAD extended data (XData) that carries pay item information on
' drawing objects, and keeps the properties list on frmMain in step. Reading goes through
' GetXDataFromObject and XDataToStringPairs, which turn a ResultBuffer into code/value string
' pairs. Writing goes the other way: AppendDataToObjects merges old and new pairs, turns them back
' into TypedValues and hands the buffer to CopyResultBufferToXData. Removing a pay item reuses
' that same merge path with a remove flag. Several methods set the shared CurrentObjectID, so
' later calls such as AppendPayItemToObject act on whichever object was touched last.
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports acCmEd = Autodesk.AutoCAD.EditorInput
Imports acCmColor = Autodesk.AutoCAD.Colors
Imports acCmEnt = Autodesk.AutoCAD.Colors.EntityColor
Imports acBlkTbl = Autodesk.AutoCAD.DatabaseServices.BlockTable
Imports acBlkTblRec = Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
Imports acBlkRef = Autodesk.AutoCAD.DatabaseServices.BlockReference
Imports acAttrRef = Autodesk.AutoCAD.DatabaseServices.AttributeReference
Imports acDbAttDef = Autodesk.AutoCAD.DatabaseServices.AttributeDefinition
Imports acDbObj = Autodesk.AutoCAD.DatabaseServices.DBObject
Imports acDbEnt = Autodesk.AutoCAD.DatabaseServices.Entity
Imports acCmTransMgr = Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports acCmTrans = Autodesk.AutoCAD.DatabaseServices.Transaction
Imports acRegAppTbl = Autodesk.AutoCAD.DatabaseServices.RegAppTable
Imports acRegAppTblRec = Autodesk.AutoCAD.DatabaseServices.RegAppTableRecord
Imports acDatabaseServices = Autodesk.AutoCAD.DatabaseServices
Imports acApplicationServices = Autodesk.AutoCAD.ApplicationServices

Namespace EntityManager
Module moduleXData

    ''' <summary>
    ''' Opens the object read-only in the `doc` document and returns its whole XData buffer. Any
    ''' exception is logged and Nothing is returned, so callers must treat Nothing both as "no
    ''' XData" and as "could not read".
    ''' </summary>
    Public Function GetXDataFromObject(ByVal sObjectId As acDatabaseServices.ObjectId) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim result As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = Nothing
        Try
            Using trans As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.TransactionManager.StartTransaction
                Try
                    Dim myDBObject As Autodesk.AutoCAD.DatabaseServices.DBObject = DirectCast(trans.GetObject(sObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.DBObject)

                    result = myDBObject.XData()
                Finally
                    ' The commit is in Finally so the transaction closes even when GetObject or
                    ' the cast throws; the exception still reaches the outer Catch.
                    trans.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the full .NET type name of the entity, for example the Civil 3D Alignment name that
    ''' AppendDataToObjects compares against. There is no Catch, so an id that is not an Entity
    ''' makes the DirectCast throw to the caller.
    ''' </summary>
    Public Function GetEntityTypeObject(ByVal sObjectId As acDatabaseServices.ObjectId, ByVal _doc As acApplicationServices.Document) As String
        Dim sResult As String = ""
        Using ObjLockTrans As acCmTrans = _doc.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim myEnt As acDbEnt = DirectCast(ObjLockTrans.GetObject(sObjectId, acDatabaseServices.OpenMode.ForRead), acDbEnt)
                sResult = myEnt.GetType.ToString
            Finally
                ObjLockTrans.Commit()
            End Try
        End Using
        Return sResult
    End Function

    ''' <summary>
    ''' Each TypedValue becomes a pair of its numeric type code as text and its value as text; a
    ''' 1001 code gives "1001". AppendDataToObjects turns the code back with CInt. An entry whose
    ''' Value is Nothing throws on ToString, is logged and skipped. A Nothing buffer gives an empty
    ''' StringPairs.
    ''' </summary>
    Public Function XDataToStringPairs(ByVal _xd As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As StringPairs
        Dim sPs As New StringPairs
        If _xd IsNot Nothing Then
            For Each rb As acDatabaseServices.TypedValue In _xd
                Try
                    sPs.Add(New myStringPair(rb.TypeCode.ToString, rb.Value.ToString))
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
            Next
        End If
        Return sPs
    End Function

    ''' <summary>
    ''' Shows the pay item data of the picked object in the properties list and returns the id
    ''' unchanged. Comparing with Nothing tests for the default (null) ObjectId, and in that case
    ''' nothing is shown or changed.
    ''' </summary>
    Public Function getEntityId(ByVal _id As acDatabaseServices.ObjectId, Optional ByVal inform As Boolean = False) As acDatabaseServices.ObjectId
        If _id = Nothing Then
            'empty id
        Else
            ' Stored before anything is read, so later appends without an id, such as
            ' AppendPayItemToObject, target this object.
            CurrentObjectID = _id
            Using acTrans As acCmTrans = doc.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim acDbObj As acDbObj = acTrans.GetObject(_id, acDatabaseServices.OpenMode.ForRead)
                    ' An empty pay item name loads the attributes without choosing a particular
                    ' pay item from the XData.
                    Dim ea As EntityAttributes = (New EntityAttributes(True)).LoadAttributesFromXData(acDbObj.XData, "")

                    ' If the first lookup fails and the object has XData, the pay item is taken
                    ' from the Civil 3D QTO pay item data and the lookup is tried again with the
                    ' second flag set. That flag is never set on the first try.
                    If Not FindByItemData(ea, False) And acDbObj.XData IsNot Nothing Then
                        ea.PayItem = getPayitemFromAeccUiQTOEntityPayItemData(acDbObj.XData)
                        If ea.PayItem <> "" Then
                            FindByItemData(ea, True)
                        End If
                    End If

                    ' With inform set and no XData, the list is cleared directly. Otherwise
                    ' RefreshProperties is called, even with a Nothing buffer, and an empty result
                    ' gives the same message.
                    If inform AndAlso acDbObj.XData Is Nothing Then
                        frmMain.ListViewProperties.Items.Clear()
                        ed_WriteMessage("No pay item data.")
                    ElseIf frmMain.RefreshProperties(acDbObj.XData, True).Count = 0 Then
                        ed_WriteMessage("No pay item data.")
                    End If
                Finally
                    acTrans.Commit()
                End Try
            End Using
        End If
        Return _id
    End Function

    ''' <summary>
    ''' Strips the XData of each named application from one entity. Assigning a buffer that holds
    ''' only the 1001 application-name group removes that application's XData in AutoCAD and leaves
    ''' the other applications' data alone. A passed collection must be a String array, or the
    ''' DirectCast throws.
    ''' </summary>
    Public Function RemoveXData(ByVal sDBObjectId As acDatabaseServices.ObjectId, ByVal doc As acApplicationServices.Document, Optional ByVal RegAppNameCol As Object = Nothing) As Boolean
        Dim sResult As Boolean = False

        'Add some regapp tokens here
        Dim sRegAppNameCol() As String = {"ZalroRa"}

        ' Check if the user wants to use default regapp token
        If RegAppNameCol IsNot Nothing Then sRegAppNameCol = DirectCast(RegAppNameCol, String())

        ' The document is locked because the entity is opened for write, which can be requested
        ' outside a command context.
        Using doc.LockDocument()
            Using acTrans As acCmTrans = doc.TransactionManager.StartTransaction()
                Try
                    Dim acDbEnt As acDbEnt = acTrans.GetObject(sDBObjectId, acDatabaseServices.OpenMode.ForWrite, False)

                    For Each sRegAppName As String In sRegAppNameCol
                        ' Applications the entity has no data for are skipped, so the method does
                        ' not add empty application groups.
                        If acDbEnt.GetXDataForApplication(sRegAppName) IsNot Nothing Then
                            Dim rbNewData As New acDatabaseServices.ResultBuffer
                            rbNewData.Add(New acDatabaseServices.TypedValue(1001, sRegAppName))
                            acDbEnt.XData = rbNewData
                        End If
                    Next
                    ' The properties list is refreshed from what is left after removal, before the
                    ' commit.
                    frmMain.RefreshProperties(acDbEnt.XData(), True)
                    sResult = True
                Finally
                    acTrans.Commit()
                End Try
            End Using
        End Using
        Return sResult
    End Function

    ''' <summary>
    ''' Removes the pay item held by the first selected row of the current list view from one
    ''' object. The updated buffer is read back to find that pay item's layer, and the entity is
    ''' moved there. Any exception, including having no selected row, is swallowed and gives False.
    ''' </summary>
    Public Function RemovePayItemData(ByVal sDBObjectId As acDatabaseServices.ObjectId, ByVal doc As acApplicationServices.Document, Optional ByVal RegAppNameCol As Object = Nothing) As Boolean
        Dim sResult As Boolean = False
        Try
            Dim EA As EntityAttributes = TryCast(frmMain.CurrentListView.SelectedItems(0).Tag, EntityAttributes)
            Dim rb As New acDatabaseServices.ResultBuffer
            Dim sPsNew As StringPairs = LoadSinglePayitemDataX(EA)

            ' RemoveDataFromObjects runs the normal merge with the remove flag set, so the pairs
            ' written back leave out this pay item.
            rb = RemoveDataFromObjects(doc, EA, sPsNew, sDBObjectId)
            EA = (New EntityAttributes(True)).LoadAttributesFromXData(rb, "")

            ' A blank layer skips the layer change. The current-layer name is only updated when
            ' SetLayerCurrent succeeds, so MoveEntitiesToCurrentLayer moves the entity to the
            ' layer that was really made current.
            If Trim(EA.Layer) <> "" Then
                If SetLayerCurrent(EA.Layer, True) Then
                    isCurrentPayItemLayername = EA.Layer
                    MoveEntitiesToCurrentLayer(sDBObjectId)
                End If
            End If
            frmMain.RefreshProperties(rb, True)
            sResult = True
        Catch ex As Exception
            'do nothing on error
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Runs AddRegAppTableRecord in its own locked transaction, for callers that have no
    ''' transaction open.
    ''' </summary>
    Public Sub StandAloneRegAppTableRecord()
        Using doc.LockDocument
            Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.TransactionManager.StartTransaction
                Call AddRegAppTableRecord(acTrans, doc)
                acTrans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Single-id convenience overload; it wraps the id in a one-element array.
    ''' </summary>
    Public Function CopyResultBufferToXData(ByVal rb As acDatabaseServices.ResultBuffer,
                                            ByVal _objectID As acDatabaseServices.ObjectId,
                                            Optional ByVal doc As acApplicationServices.Document = Nothing) As Boolean
        Return CopyResultBufferToXData(rb, New acDatabaseServices.ObjectId() {_objectID}, doc)
    End Function

    ''' <summary>
    ''' Writes the same buffer as the complete XData of every listed object in one transaction. The
    ''' result is True only if the whole loop finished.
    ''' </summary>
    Public Function CopyResultBufferToXData(ByVal rb As acDatabaseServices.ResultBuffer,
                                            ByVal ObjectIDs() As acDatabaseServices.ObjectId,
                                            Optional ByVal doc As acApplicationServices.Document = Nothing) As Boolean
        Dim sResult As Boolean = False

        Try
            ' With doc left as Nothing, the active document is used.
            If doc Is Nothing Then doc = acApp.DocumentManager.MdiActiveDocument
            Using doc.LockDocument

                Try
                    Dim ObjLockTrans As acDatabaseServices.Transaction = doc.TransactionManager.StartTransaction
                    Using ObjLockTrans
                        Try
                            ' Runs in the same transaction before any XData is assigned, because
                            ' AutoCAD rejects XData whose application name is not in the
                            ' RegAppTable.
                            Call AddRegAppTableRecord(ObjLockTrans, doc)
                            For Each _objectID As acDatabaseServices.ObjectId In ObjectIDs
                                ' Left on the last object in the array once the loop ends.
                                CurrentObjectID = _objectID
                                Dim myObject As acDbObj = ObjLockTrans.GetObject(_objectID, acDatabaseServices.OpenMode.ForWrite)
                                myObject.XData = rb
                            Next
                            sResult = True
                        Finally
                            ' Commit is in Finally, so if one object fails partway, the objects
                            ' already written stay changed while the method returns False.
                            ObjLockTrans.Commit()
                        End Try
                    End Using
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Removing is an append with the remove flag set: not primary and not replacing, for a single
    ''' object.
    ''' </summary>
    Public Function RemoveDataFromObjects(ByVal _doc As acApplicationServices.Document, ByRef ea As EntityAttributes, _
                                      ByVal _sPsNew As StringPairs, ByVal _objectId As acDatabaseServices.ObjectId) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim sObjectIds() As acDatabaseServices.ObjectId = {_objectId}

        Return AppendDataToObjects(_doc, ea, _sPsNew, sObjectIds, True, False, False)

    End Function

    ''' <summary>
    ''' Appends one pay item's data to CurrentObjectID without replacing existing data. The Nothing
    ''' argument to RefreshProperties asks it to refresh without a given buffer.
    ''' </summary>
    Public Sub AppendPayItemToObject(ByVal ea As EntityAttributes)
        Dim sPsNew As StringPairs = LoadSinglePayitemDataX(ea)
        Dim _ids() As acDatabaseServices.ObjectId = {CurrentObjectID}
        AppendDataToObjects(doc, ea, sPsNew, _ids, False)
        frmMain.RefreshProperties(Nothing, True)
    End Sub

    ''' <summary>
    ''' Default overload: no removal and not primary, with the replace choice passed through.
    ''' </summary>
    Public Function AppendDataToObjects(ByVal _doc As acApplicationServices.Document, ByRef ea As EntityAttributes, _
                                        ByVal _sPsNew As StringPairs, ByVal _objectIds() As acDatabaseServices.ObjectId, _
                                        Optional ByVal _replace As Boolean = False) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer

        Return AppendDataToObjects(_doc, ea, _sPsNew, _objectIds, False, False, _replace)
    End Function

    ''' <summary>
    ''' Rebuilds one object's data from a list of pay item names. The given pay item takes the new
    ''' pairs, and every other listed item takes its own data as currently stored on the object.
    ''' With _payitems {"A","B"} and PayItem "B", the primary path merges B's new data and then A's
    ''' stored data, while the other path keeps list order: A then B.
    ''' </summary>
    Public Function AppendDataToObjects(ByVal _doc As acApplicationServices.Document, ByRef ea1 As EntityAttributes, _
                                        ByVal _sPsNew As StringPairs, ByVal _objectId As acDatabaseServices.ObjectId, _
                                        ByVal _payitems As List(Of String), ByVal _primary As Boolean) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim sc As String = ea1.PayItem
        Dim rb As New acDatabaseServices.ResultBuffer
        Try
            Dim sPs As New StringPairs
            If _primary Then
                For Each pi As String In _payitems
                    If pi = sc Then
                        sPs = New StringPairs(MergePayitemData(sPs, _sPsNew, "", False))
                    End If
                Next
                For Each pi As String In _payitems
                    Dim ea_check As String = pi
                    If ea_check <> sc Then
                        ' The XData is read again for each pay item rather than once; nothing in
                        ' this loop writes to the object, so every read sees the same data.
                        Dim eax As EntityAttributes = (New EntityAttributes(True)).LoadAttributesFromXData(GetXDataFromObject(_objectId), pi)
                        Dim psx As StringPairs = LoadSinglePayitemDataX(eax)
                        sPs = New StringPairs(MergePayitemData(sPs, psx, "", False))
                    End If
                Next
            Else
                For Each pi As String In _payitems
                    If pi = sc Then
                        sPs = New StringPairs(MergePayitemData(sPs, _sPsNew, "", False))
                    Else
                        Dim eax As EntityAttributes = (New EntityAttributes(True)).LoadAttributesFromXData(GetXDataFromObject(_objectId), pi)
                        Dim psx As StringPairs = LoadSinglePayitemDataX(eax)
                        sPs = New StringPairs(MergePayitemData(sPs, psx, "", False))
                    End If
                Next
            End If

            If sPs Is Nothing Then
                Beep()
                ed_WriteMessage("Pay item " & sc & " data is missing or corrupt, not appended.")
                Return rb
            End If

            For Each sp As myStringPair In sPs
                rb.Add(New acDatabaseServices.TypedValue(CInt(sp.String1), sp.String2))
            Next

            ' The buffer is returned even when this write fails, since the write result is not
            ' checked.
            CopyResultBufferToXData(rb, _objectId, _doc)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return rb
    End Function

    ''' <summary>
    ''' Main append/remove routine, run per object. For each object not erased, it either strips the
    ''' known pay item applications (replace) or reads the existing pairs. It merges in the new
    ''' pairs, minus the removed pay item when removing, and writes the result. The returned buffer
    ''' belongs to the last object processed.
    ''' </summary>
    Public Function AppendDataToObjects(ByVal _doc As acApplicationServices.Document, ByRef ea As EntityAttributes, _
                                ByVal _sPsNew As StringPairs, ByVal _objectIds() As acDatabaseServices.ObjectId, _
                                ByVal _remove As Boolean, ByVal _primary As Boolean, _
                                ByVal _replace As Boolean) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim _sc As String = ea.PayItem
        Dim rb As New acDatabaseServices.ResultBuffer
        Dim _primaryArg As Boolean = _primary
        Try
            For Each objectId As acDatabaseServices.ObjectId In _objectIds
                If objectId.IsErased = False Then
                    CurrentObjectID = objectId
                    ' A fresh buffer is made for each object so that pairs from one object do not
                    ' leak into the next.
                    rb = New acDatabaseServices.ResultBuffer

                    Dim sPsOld As New StringPairs
                    If _replace Then
                        Dim strAppNameCol() As String = {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                        ' With replace set the old pairs stay empty, so the object is always
                        ' treated as primary below.
                        RemoveXData(objectId, doc, strAppNameCol)
                    Else
                        sPsOld = XDataToStringPairs(GetXDataFromObject(objectId))
                    End If
                    ' Each object starts from the caller's _primary; only an object without data
                    ' is made primary.
                    _primary = _primaryArg OrElse sPsOld.Count = 0 'if there is no data assume it is the primary object to avoid entities not belonging to it

                    Dim remove As String = ""
                    If _remove Then
                        remove = Trim(_sc)
                    End If

                    ' The remove argument is empty unless removing, so a plain append merges
                    ' without dropping anything.
                    Dim sPs As New StringPairs(MergePayitemData(sPsOld, _sPsNew, remove, _primary))

                    ' This Return also leaves the loop, so any remaining objects are not
                    ' processed.
                    If sPs Is Nothing Then
                        Beep()
                        ed_WriteMessage("Pay item " & _sc & " data is missing or corrupt, not appended.")
                        Return rb
                    End If

                    ' Type codes go back from text to Integer with CInt. A non-numeric code
                    ' throws, and the exception is logged by the outer Catch, which also stops the
                    ' loop.
                    For Each sp As myStringPair In sPs
                        rb.Add(New acDatabaseServices.TypedValue(CInt(sp.String1), sp.String2))
                    Next

                    If CopyResultBufferToXData(rb, objectId, _doc) = True Then
                        If _primary Then
                            'move entity to the object layer
                            If Not MoveEntitiesToCurrentLayer(objectId) Then
                                ed_WriteMessage("Failed to update entity's layer to " & isValidLayerLayername & ". Entity may be on wrong layer.")
                                rb = New acDatabaseServices.ResultBuffer
                                For Each sp As myStringPair In sPsOld
                                    rb.Add(New acDatabaseServices.TypedValue(CInt(sp.String1), sp.String2))
                                Next
                                CopyResultBufferToXData(rb, objectId, _doc)
                            End If
                            ' Civil 3D alignments are excluded from AddXRecordData by full type
                            ' name. AddXRecordData still runs for other entities even after a
                            ' failed layer move.
                            Dim typeOfEntity As String = GetEntityTypeObject(objectId, _doc)
                            If Not typeOfEntity = "Autodesk.Civil.Land.DatabaseServices.Alignment" Then
                                AddXRecordData()
                            Else
                                Main.Log.Warn("Bypassed Civil3D Alignment object.")
                            End If
                        Else
                            ' Non-primary objects get their data but keep their layer, and the
                            ' warning is raised instead.
                            SelectedPayItemsActiveWarning(True)
                        End If
                    End If
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return rb
    End Function

    ''' <summary>
    ''' Applies each chosen pay item to all given objects. Only the first applied pay item may
    ''' replace existing data, because _replace is cleared after each append, so later items merge
    ''' on top of it.
    ''' </summary>
    Public Sub ProcessPayItems(ByVal _doc As acApplicationServices.Document, ByVal _objectIds() As acDatabaseServices.ObjectId, ByVal _replace As Boolean)
        Dim EA As EntityAttributes = Nothing
        Try
            If Not isSelectedPayitemList() Then 'active payitem is separate from the current selection
                ' Only the last N of the ten slots in selectedLVIs1 are used, where N is the
                ' number of selected rows. With 3 selected rows idx is 7, so slots 7 to 9 are
                ' used. With 12 selected rows idx would be -2, is clamped to 0, and all ten slots
                ' are used.
                Dim idx As Integer = 10 - SelectedPayitem.ListView.SelectedItems.Count
                If idx < 0 Then idx = 0
                For i As Integer = idx To 9
                    Dim lvi As ListViewItem = frmMain.selectedLVIs1(i)
                    If lvi IsNot Nothing Then
                        If isPayItem(lvi) Then
                            EA = lvi.Tag
                            AppendDataToObjects(_doc, EA, LoadSinglePayitemDataX(EA), _objectIds, _replace)
                            _replace = False
                        Else
                            ed_WriteMessage("Not a pay item.")
                        End If
                    End If
                Next
            Else 'listview is checkbox list
                For Each item As ListViewItem In frmMain.ListViewSelectedPayitems.CheckedItems
                    ' A checked row's Tag is either the EntityAttributes itself or another
                    ' ListViewItem whose Tag holds it.
                    If item.Tag.GetType Is GetType(ListViewItem) Then
                        EA = CType(item.Tag, ListViewItem).Tag
                    Else
                        EA = item.Tag
                    End If
                    ' Only the first checked item, the one applied with replace, sets the current
                    ' pay item layer name that the primary layer move uses.
                    If _replace Then
                        isCurrentPayItemLayername = EA.Layer
                    End If
                    AppendDataToObjects(_doc, EA, LoadSinglePayitemDataX(EA), _objectIds, _replace)
                    _replace = False
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Warn("Exception in: " & Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

End Module
End Namespace
