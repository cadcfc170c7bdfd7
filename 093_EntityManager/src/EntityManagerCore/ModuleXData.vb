' Reads, rewrites and strips the XData that records pay items on drawing objects, and keeps the
' main form's property list in step. Reads open an object in a transaction and turn its
' ResultBuffer into text pairs. Writes lock the document, register the app and put one buffer on
' every listed object. The AppendDataToObjects overloads take each object's current pairs, merge a
' pay item's pairs in through MergePayitemData, write the result back and, for a primary item,
' move the entity to the current layer. Several methods use the shared doc rather than a passed
' document, and several set the shared CurrentObjectID.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common
Imports ACAD = Autodesk.AutoCAD.ApplicationServices
Imports DwgUtil = PELTELIN.CADD.Civil3D.DwgUtilities
Imports DbMain = PELTELIN.CADD.Civil3D.DatabaseMain
Imports DrawBlockGroupToolCore
Imports PayitemNormalize
Namespace EntityManagerCore
Module moduleXData

    ''' <summary>
    ''' Returns the object's XData read through the shared doc. It returns Nothing when the object
    ''' has none, or when opening it throws, which is logged as a warning and not rethrown.
    ''' </summary>
    Public Function GetXDataFromObject(ByVal sObjectId As ObjectId) As ResultBuffer
        GetXDataFromObject = Nothing

        Try
            Using myT As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    Dim dbObj As DBObject = myT.GetObject(sObjectId, OpenMode.ForRead)
                    GetXDataFromObject = dbObj.XData
                Finally
                    ' The commit runs even after a failed read; nothing was opened for write, so
                    ' it only ends the transaction.
                    myT.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the full .NET type name of the entity, which AppendDataToObjects compares to the
    ''' Civil 3D Alignment class name. With no Catch here, an object that is not an Entity makes
    ''' CType throw out to the caller.
    ''' </summary>
    Public Function GetEntityTypeObject(ByVal sObjectId As ObjectId, ByVal _doc As Document) As String
        GetEntityTypeObject = ""

        Using tr As Transaction = _doc.TransactionManager.StartOpenCloseTransaction()

            Try
                Dim entityObject As DBObject = tr.GetObject(sObjectId, OpenMode.ForRead)
                Dim ent As Entity = CType(entityObject, Entity)
                GetEntityTypeObject = ent.GetType.ToString

            Finally
                tr.Commit()
            End Try
        End Using

    End Function

    ''' <summary>
    ''' Nothing gives an empty list. Each value becomes a text pair of numeric type code and value,
    ''' e.g. (1001, "ZalroRa") gives ("1001", "ZalroRa"), so values come back as text only. An entry
    ''' that fails to convert is logged and left out, so the list can be shorter than the buffer.
    ''' </summary>
    Public Function XDataToStringPairs(_xd As ResultBuffer) As StringPairs

        XDataToStringPairs = New StringPairs

        If _xd IsNot Nothing Then
            For Each rb As TypedValue In _xd

                Try
                    XDataToStringPairs.Add(New myStringPair(rb.TypeCode.ToString, rb.Value.ToString))
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try

            Next
        End If

    End Function

    ''' <summary>
    ''' Makes _id the CurrentObjectID and looks for a pay item matching the object's XData. When
    ''' none is found, it falls back to the pay item read from the Civil 3D QTO data, then refreshes
    ''' the property list. The same id is always returned.
    ''' </summary>
    Public Function getEntityId(_id As ObjectId, Optional inform As Boolean = False) As ObjectId
        ' A null id returns at once, leaving CurrentObjectID and the form untouched.
        If _id = Nothing Then : Return _id : End If
        CurrentObjectID = _id

        Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim entityObject As DBObject = tr.GetObject(_id, OpenMode.ForRead)
                Dim ea = New EntityAttributes(True).LoadAttributesFromXData(entityObject.XData, "")
                ' The first lookup passes False. The second passes True and runs only when the QTO
                ' data yields a non-empty pay item name.
                If Not FindByItemData(ea, False) Then
                    If entityObject.XData IsNot Nothing Then
                        ea.PayItem = getPayitemFromAeccUiQTOEntityPayItemData(entityObject.XData)
                        If ea.PayItem <> "" Then
                            FindByItemData(ea, True)
                        End If
                    End If
                End If
                ' The list is cleared only when inform is set and there is no XData. In every
                ' other case, including a Nothing buffer with inform False, the properties are
                ' rebuilt from the XData.
                If inform AndAlso entityObject.XData Is Nothing Then
                    frmMain.ListViewProperties.Items.Clear()
                    ed_WriteMessage("No pay item data.")
                Else
                    Dim list As Collection = frmMain.RefreshProperties(entityObject.XData, True)
                    If list.Count = 0 Then
                        ed_WriteMessage("No pay item data.")
                    End If
                End If
            Finally
                tr.Commit()
            End Try
        End Using
        Return _id
    End Function


    ''' <summary>
    ''' For each named app that has data, sets XData to a buffer holding only that app's 1001 name,
    ''' which AutoCAD takes as dropping that app's XData. Returns True after the form is refreshed.
    ''' Errors are not caught here, but the Finally still commits.
    ''' </summary>
    Public Function RemoveXData(ByVal sDBObjectId As ObjectId, ByVal doc As Document, Optional RegAppNameCol As Object = Nothing) As Boolean
        RemoveXData = False

        ' Defaults to the ZalroRa app. A caller's collection must convert to String(), or the
        ' assignment throws.
        Dim regappcol As String() = New String() {"ZalroRa"}
        If RegAppNameCol IsNot Nothing Then
            regappcol = RegAppNameCol
        End If

        Using myLock As DocumentLock = doc.LockDocument()
            Using myT As Transaction = doc.TransactionManager.StartTransaction()
                Try
                    ' Opening for write with openErased False means an erased object throws here.
                    Dim ent As Entity = CType(myT.GetObject(sDBObjectId, OpenMode.ForWrite, False), Entity)
                    For Each sItem As String In regappcol
                        ' Apps with no data on the entity are skipped, so an unused name costs
                        ' nothing.
                        If ent.GetXDataForApplication(sItem) IsNot Nothing Then
                            Dim rb As ResultBuffer = New ResultBuffer()
                            rb.Add(New TypedValue(1001, sItem))
                            ent.XData = rb
                        End If
                    Next
                    frmMain.RefreshProperties(ent.XData, True)
                    RemoveXData = True

                Finally
                    myT.Commit()
                End Try
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Takes the EntityAttributes of the first selected row in CurrentListView and rewrites the
    ''' object's XData without that pay item. It then reloads attributes from the resulting buffer.
    ''' If those name a layer, that layer is made current and the entity is moved onto it. Any
    ''' exception, such as no row being selected, is swallowed and leaves the result False.
    ''' </summary>
    Public Function RemovePayItemData(ByVal sDBObjectId As ObjectId, ByVal doc As Document, Optional RegAppNameCol As Object = Nothing) As Boolean
        RemovePayItemData = False

        Try
            ' SelectedItems(0) throws when nothing is selected; the empty Catch below turns that
            ' into a False return.
            Dim ea As EntityAttributes = TryCast(frmMain.CurrentListView.SelectedItems(0).Tag, EntityAttributes)
            Dim newrb As ResultBuffer = New ResultBuffer()

            Dim _sPs As StringPairs = LoadSinglePayitemDataX(ea)
            newrb = RemoveDataFromObjects(doc, ea, _sPs, sDBObjectId)

            ea = New EntityAttributes(True).LoadAttributesFromXData(newrb, "")
            ' A blank or whitespace-only layer name skips the layer change.
            If Trim(ea.Layer) <> "" Then
                If SetLayerCurrent(ea.Layer, True) Then
                    isCurrentPayItemLayername = ea.Layer
                    MoveEntitiesToCurrentLayer(sDBObjectId)
                End If
            End If
            frmMain.RefreshProperties(newrb, True)


            RemovePayItemData = True
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Registers the app in its own locked transaction, for callers that do not already hold one;
    ''' AddRegAppTableRecord needs the transaction passed in.
    ''' </summary>
    Public Sub StandAloneRegAppTableRecord()

        Using myLock As DocumentLock = doc.LockDocument()
            Using myT As Transaction = doc.TransactionManager.StartTransaction()

                AddRegAppTableRecord(myT, doc)

                myT.Commit()
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Wraps the single id in a one-element array for the overload below.
    ''' </summary>
    Public Function CopyResultBufferToXData(rb As ResultBuffer, _objectID As ObjectId, Optional doc As Document = Nothing) As Boolean
        Return CopyResultBufferToXData(rb, {_objectID}, doc)
    End Function
    ''' <summary>
    ''' With doc left as Nothing, the active document is used. Every object gets the same buffer.
    ''' </summary>
    Public Function CopyResultBufferToXData(rb As ResultBuffer, ObjectIDs() As ObjectId, Optional doc As Document = Nothing) As Boolean
        ' True only when every object was written. If one object fails partway, the error is
        ' logged and the result is False, yet the Finally still commits the objects written before
        ' it.
        CopyResultBufferToXData = False
        If doc Is Nothing Then doc = ACAD.Application.DocumentManager.MdiActiveDocument

        Try
            Using myLock As DocumentLock = doc.LockDocument()
                Try
                    Using myT As Transaction = doc.TransactionManager.StartTransaction()
                        Try

                            ' The app name must be registered before any XData that names it can
                            ' be assigned.
                            AddRegAppTableRecord(myT, doc)

                            For Each ObjectID As ObjectId In ObjectIDs
                                ' After the loop, CurrentObjectID holds the last id written, or
                                ' the id that failed.
                                CurrentObjectID = ObjectID
                                Dim dbobj As DBObject = myT.GetObject(ObjectID, OpenMode.ForWrite)
                                dbobj.XData = rb
                            Next
                            CopyResultBufferToXData = True

                        Finally
                            myT.Commit()
                        End Try
                    End Using
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try

            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs the full overload with _remove True, _primary False and _replace False. The object's
    ''' pairs are read, the three apps are stripped, and the trimmed pay item name goes to
    ''' MergePayitemData as the current item.
    ''' </summary>
    Public Function RemoveDataFromObjects(_doc As ACAD.Document, ByRef ea As EntityAttributes, _sPsNew As StringPairs, _objectId As ObjectId) As ResultBuffer

        Dim _objectIds() As ObjectId = {_objectId}
        Return AppendDataToObjects(_doc, ea, _sPsNew, _objectIds, True, False, False)

    End Function

    ''' <summary>
    ''' Applies ea's pay item to CurrentObjectID through the shared doc, merging it with the data
    ''' already there rather than replacing it.
    ''' </summary>
    Public Sub AppendPayItemToObject(ea As EntityAttributes)

        Dim _sPs As StringPairs = LoadSinglePayitemDataX(ea)
        Dim _objectIds() As ObjectId = {CurrentObjectID}

        AppendDataToObjects(doc, ea, _sPs, _objectIds, False)

        frmMain.RefreshProperties(Nothing, True)

    End Sub

    ''' <summary>
    ''' Neither removes nor forces primary. A target with no pairs yet still becomes primary inside
    ''' the full overload.
    ''' </summary>
    Public Function AppendDataToObjects(_doc As ACAD.Document, ByRef ea As EntityAttributes, _sPsNew As StringPairs, _objectIds() As ObjectId, Optional _replace As Boolean = False) As ResultBuffer
        Return AppendDataToObjects(_doc, ea, _sPsNew, _objectIds, False, False, _replace)
    End Function

    ''' <summary>
    ''' Rebuilds one object's data from a list of pay item names: the item equal to ea1's pay item
    ''' takes _sPsNew, and every other item is reloaded from the object's current XData. _primary
    ''' only changes the order. With payitems {"A","B"} and ea1 on "B", primary merges B then A;
    ''' otherwise A then B.
    ''' </summary>
    Public Function AppendDataToObjects(_doc As ACAD.Document, ByRef ea1 As EntityAttributes, _sPsNew As StringPairs,
                                 _objectId As ObjectId, _payitems As List(Of String), _primary As Boolean) As ResultBuffer
        Dim _oldPayitem As String = ea1.PayItem
        AppendDataToObjects = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
        Try

            Dim _sPs As New StringPairs

            If _primary Then
                For Each strItm In _payitems
                    If strItm = _oldPayitem Then
                        _sPs = New StringPairs(MergePayitemData(_sPs, _sPsNew, "", False))
                    End If
                Next
                For Each strItm In _payitems
                    If strItm <> _oldPayitem Then
                        'And all other are merged with their current data.
                        Dim ea = New EntityAttributes(True).LoadAttributesFromXData(GetXDataFromObject(_objectId), strItm)
                        _sPs = New StringPairs(MergePayitemData(_sPs, LoadSinglePayitemDataX(ea), "", False))
                    End If
                Next
            Else
                For Each strItm In _payitems
                    If strItm = _oldPayitem Then
                        'New data for primary pay item
                        _sPs = New StringPairs(MergePayitemData(_sPs, _sPsNew, "", False))
                    Else
                        'And all other are merged with their current data.
                        Dim ea = New EntityAttributes(True).LoadAttributesFromXData(GetXDataFromObject(_objectId), strItm)
                        _sPs = New StringPairs(MergePayitemData(_sPs, LoadSinglePayitemDataX(ea), "", False))
                    End If
                Next
            End If
            If _sPs Is Nothing Then
                Beep()
                ed_WriteMessage("Pay item " & _oldPayitem & " data is missing or corrupt, not appended.")
                Exit Function
            End If

            'Convert StringPairs to ResultsBuffer
            For Each _sp As myStringPair In _sPs
                ' String1 is converted to the numeric type code. String2 stays a String, so every
                ' value is written back as text whatever its code.
                Dim stringpair As New TypedValue(_sp.String1, _sp.String2)
                AppendDataToObjects.Add(stringpair)
            Next
            'Save the entity manager xdata to objects
            CopyResultBufferToXData(AppendDataToObjects, _objectId, _doc)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles each non-erased object in turn. It starts from the object's current pairs, or from
    ''' none on replace, strips the three apps on replace or remove, merges in _sPsNew and writes
    ''' the result. For a primary item it then moves the entity to the current layer. The returned
    ''' buffer is the one built for the last object handled.
    ''' </summary>
    Public Function AppendDataToObjects(_doc As ACAD.Document, ByRef ea As EntityAttributes, _sPsNew As StringPairs, _objectIds() As ObjectId, _remove As Boolean, _primary As Boolean, _replace As Boolean) As ResultBuffer
        Dim _oldPayitem As String = ea.PayItem
        AppendDataToObjects = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        ' _primary is reassigned for each object, so the caller's value is kept here; otherwise
        ' one object with empty data would make every later object primary.
        Dim _primaryArg As Boolean = _primary
        Try

            For Each _objectId As ObjectId In _objectIds

                ' Erased ids are skipped without updating CurrentObjectID.
                If _objectId.IsErased Then : Continue For
                Else
                    CurrentObjectID = _objectId
                End If
                Dim _sPs As New StringPairs
                ' Replace strips the three apps' data and starts from an empty list; otherwise the
                ' object's current pairs are the base, and a removal strips the apps after reading them.
                Dim regappcol() = {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                If _replace Then            'Erase Xdata
                    RemoveXData(_objectId, doc, regappcol)
                Else
                    _sPs = XDataToStringPairs(GetXDataFromObject(_objectId))
                    If _remove Then RemoveXData(_objectId, doc, regappcol)
                End If
                ' An object with no pairs always gets primary handling. For example, _replace True
                ' leaves _sPs empty, so Count is 0 and the object is primary.
                _primary = _primaryArg OrElse _sPs.Count = 0
                ' A fresh buffer for each object keeps pairs from earlier objects out of this one.
                AppendDataToObjects = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()

                Dim _currentpayitem As String = ""
                ' Only a removal passes the old pay item name; appends and replacements pass "".
                If _remove Then : _currentpayitem = Trim(_oldPayitem) : End If

                'Add them back in
                Dim _newSPs As StringPairs
                _newSPs = New StringPairs(MergePayitemData(_sPs, _sPsNew, _currentpayitem, _primary))

                If _newSPs Is Nothing Then
                    Beep()
                    ed_WriteMessage("Pay item " & _oldPayitem & " data is missing or corrupt, not appended.")
                    Exit Function
                End If

                'Convert StringPairs to ResultsBuffer
                For Each _sp As myStringPair In _newSPs
                    Dim stringpair As New TypedValue(_sp.String1, _sp.String2)
                    AppendDataToObjects.Add(stringpair)
                Next

                ' When the write fails, this object gets no layer move, record update or warning.
                If CopyResultBufferToXData(AppendDataToObjects, _objectId, _doc) Then
                    If _primary Then
                        If MoveEntitiesToCurrentLayer(_objectId) Then

                        Else
                            ed_WriteMessage("Failed to update entity's layer to " & isValidLayerLayername & ". Entity may be on wrong layer.")
                            'In case layer move fails, reappend the old data
                            AppendDataToObjects = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
                            ' Writes back the pairs read before the merge. On a replace those are
                            ' empty, so the restored buffer holds no pairs.
                            For Each _sp As myStringPair In _sPs
                                Dim stringpair As New TypedValue(_sp.String1, _sp.String2)
                                AppendDataToObjects.Add(stringpair)
                            Next
                            If CopyResultBufferToXData(AppendDataToObjects, _objectId, _doc) Then

                            End If

                        End If
                        ' The type is compared by its full name string; Alignment objects skip
                        ' AddXRecordData.
                        If GetEntityTypeObject(_objectId, _doc) <> "Autodesk.Civil.Land.DatabaseServices.Alignment" Then
                            AddXRecordData()
                        Else
                            Main.Log.Warn("Bypassed Civil3D Alignment object.")
                        End If
                    Else
                        ' A non-primary append raises the selected pay items warning instead of
                        ' moving the layer.
                        SelectedPayItemsActiveWarning(True)
                    End If
                End If

            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies each chosen pay item to every object in _objectIds, one pay item after another. Only
    ''' the first item applied uses the caller's _replace; after it, _replace is cleared so later
    ''' items merge on top. Items come from selectedLVIs1 or from the checked rows of
    ''' ListViewSelectedPayitems, depending on isSelectedPayitemList.
    ''' </summary>
    Public Sub ProcessPayItems(_doc As ACAD.Document, _objectIds() As ObjectId, _replace As Boolean)
        Dim ea As EntityAttributes = Nothing
        Try
            If Not isSelectedPayitemList() Then
                ' Reads the last N of the ten slots, where N is the selection count. With 3
                ' selected, ndx is 7 and slots 7 to 9 are read; with 12 selected, ndx is -2,
                ' clamped to 0, so all ten slots are read.
                Dim ndx As Integer = 10 - SelectedPayitem.ListView.SelectedItems.Count
                If ndx < 0 Then : ndx = 0 : End If
                For n As Integer = ndx To 9
                    Dim ph As ListViewItem = frmMain.selectedLVIs1(n)
                    ' Empty slots and non-pay-item rows leave _replace unchanged for the next
                    ' item.
                    If ph Is Nothing Then : Continue For
                    Else
                        If isPayItem(ph) Then
                            ea = ph.Tag
                            AppendDataToObjects(_doc, ea, LoadSinglePayitemDataX(ea), _objectIds, _replace)
                            _replace = False
                        Else
                            ed_WriteMessage("Not a pay item.")
                            Continue For
                        End If
                    End If
                Next
            Else
                For Each ph As ListViewItem In frmMain.ListViewSelectedPayitems.CheckedItems

                    ' A row's Tag may be another ListViewItem whose own Tag holds the
                    ' EntityAttributes. A Tag of Nothing throws here, and the Catch below ends the
                    ' loop.
                    If ph.Tag.GetType() Is GetType(ListViewItem) Then
                        ea = CType(ph.Tag, ListViewItem).Tag
                    Else
                        ea = ph.Tag
                    End If
                    ' Because _replace is cleared after the first item, only the first checked
                    ' item's layer becomes the current pay item layer name.
                    If _replace Then : isCurrentPayItemLayername = ea.Layer : End If

                    Dim _sPs = LoadSinglePayitemDataX(ea)

                    AppendDataToObjects(_doc, ea, _sPs, _objectIds, _replace)
                    _replace = False
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

End Module
End Namespace
