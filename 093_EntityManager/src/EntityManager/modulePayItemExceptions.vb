' Lists model-space entities whose pay item xdata has no stored entry, or differs from one, in a
' modeless form, and lets a listed row's data be removed or removed and re-applied.
' GetPayItemExceptionsData shows the form. LoadAndProcessEntities scans model space and uses
' getPayItems to pull pay item values from each entity's xdata. For each flagged value it adds a
' row whose Tag is an ObjectIDEntityAttributes pairing the entity id with the attributes parsed
' for that value. RemoveOnly and RemoveAndReplace take such a row: Remove strips the data, Append
' re-processes the entity, and each then moves the entity onto the layer named in its remaining
' xdata.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManager
Module modulePayItemExceptions
    ''' <summary>
    ''' Marks which application section of the xdata the current entry belongs to while getPayItems
    ''' walks the entries in order; a group stays in force until a later application name or an
    ''' adhoc entry changes it.
    ''' </summary>
    Private Enum Group
        PELTELIN
        Adhocs
        QTO
        QTOParms
    End Enum
    ''' <summary>
    ''' Pairs an entity's ObjectId with the attributes parsed for one of its pay items, so a list
    ''' row's Tag is enough for Remove and Append to find both the entity and its data again.
    ''' </summary>
    Public Class ObjectIDEntityAttributes
        Dim _objectId As ObjectId
        Dim _ea As EntityAttributes
        ''' <summary>
        ''' Leaves a default ObjectId and no attributes; both are then set through the properties.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(objectid As ObjectId, ea As EntityAttributes)
            _objectId = objectid
            _ea = ea
        End Sub
        Public Property ObjectId() As ObjectId
            Get
                Return _objectId
            End Get
            Set(ByVal value As ObjectId)
                _objectId = value
            End Set
        End Property
        Public Property ea() As EntityAttributes
            Get
                Return _ea
            End Get
            Set(ByVal value As EntityAttributes)
                _ea = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Keeps only the listed entity types (the inner OR group) that also carry xdata registered as
    ''' ZalroRa (code 1001). The -4 entries only open and close the groups.
    ''' </summary>
    Public acTypValArraySelectionFilter_PELTELINApplication() As TypedValue = {
        New TypedValue(-4, "<and"),
        New TypedValue(-4, "<or"),
        New TypedValue(0, "LINE"),
        New TypedValue(0, "LWPOLYLINE"),
        New TypedValue(0, "POLYLINE"),
        New TypedValue(0, "ELLIPSE"),
        New TypedValue(0, "SPLINE"),
        New TypedValue(0, "CIRCLE"),
        New TypedValue(0, "HATCH"),
        New TypedValue(0, "ARC"),
        New TypedValue(0, "INSERT"),
        New TypedValue(0, "MTEXT"),
        New TypedValue(0, "MULTILEADER"),
        New TypedValue(0, "AECC_FEATURE_LINE"),
        New TypedValue(0, "AECC_AUTO_CORRIDOR_FEATURE_LINE"),
        New TypedValue(0, "AECC_STRUCTURE"),
        New TypedValue(-4, "or>"),
        New TypedValue(1001, "ZalroRa"),
        New TypedValue(-4, "and>")}
    ''' <summary>
    ''' A new form is created only when none exists or the previous one was closed and disposed, so
    ''' repeated calls do not open a second copy; being modeless, the drawing stays usable while it
    ''' is open.
    ''' </summary>
    Public Sub GetPayItemExceptionsData()

        If frmPayItemExceptions Is Nothing OrElse frmPayItemExceptions.IsDisposed Then
            frmPayItemExceptions = New formPayItemExceptions
            Application.ShowModelessDialog(frmPayItemExceptions)
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when the whole model-space scan finishes without an exception; the list is
    ''' cleared first, so a failed scan leaves it empty or partly filled.
    ''' </summary>
    Public Function LoadAndProcessEntities() As Boolean
        LoadAndProcessEntities = False
        Try
            frmPayItemExceptions.ListViewSelectedPayitems.Items.Clear()
            Dim lvi As ListViewItem
            ' Every object is opened for read, so the transaction is committed in Finally even
            ' after an error.
            Using myTransaction As Transaction = db.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim acBlkTbl As BlockTable = myTransaction.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = myTransaction.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    For Each objectID As ObjectId In acBlkTblRec
                        ' Each entity's xdata buffer is disposed once its pay items are read;
                        ' entities with no xdata give Nothing and add no rows.
                        Using rb As ResultBuffer = myTransaction.GetObject(objectID, OpenMode.ForRead).XData
                        If Not rb Is Nothing Then
                            Dim PayItems = getPayItems(rb)
                            ' count is the 1-based position of the pay item on this entity: with
                            ' two pay items the first row gets the primary note and the second
                            ' does not, and a single pay item never gets it.
                            Dim count = 0
                            For Each payitem As String In PayItems
                                count += 1
                                Dim msg As String = ""
                                If PayItems.Count > 1 And count = 1 Then
                                    msg = "Pay Item is primary. Replacement may change layer. "
                                End If
                                ' Attributes are parsed from the same buffer but for this one pay
                                ' item value, so each value on an entity is checked on its own.
                                Dim ea As EntityAttributes = New EntityAttributes(True).LoadAttributesFromXData(rb, payitem)
                                Dim different As Boolean = False
                                ' A row is added when FindByItemData returns False or leaves
                                ' different set to True; a matching, identical entry adds nothing.
                                If Not FindByItemData(ea, False, different) OrElse different Then
                                    ' A blank pay item value never produces a row, even when it is
                                    ' unmatched.
                                    If ea.PayItem <> "" Then
                                        ' The row text is the entity id; sub-items follow in the
                                        ' order pay item, description, layer, block, then the
                                        ' message.
                                        lvi = New ListViewItem(objectID.ToString)
                                        lvi.SubItems.Add(ea.PayItem)
                                        lvi.SubItems.Add(ea.Description)
                                        lvi.SubItems.Add(ea.Layer)
                                        lvi.SubItems.Add(ea.Block)
                                        ' The special colour marks entries that were found but
                                        ' differ; the normal colour marks entries that were not
                                        ' found.
                                        If different Then
                                            lvi.ForeColor = ForeColorSpecial
                                            msg &= "Pay Item found differs from database entry."
                                        Else
                                            lvi.ForeColor = ForeColorNormal
                                            msg &= "Pay Item not found."
                                        End If
                                        lvi.SubItems.Add(msg)
                                        ' Remove and Append read this Tag back to find the entity
                                        ' and the attributes to act on.
                                        lvi.Tag = New ObjectIDEntityAttributes(objectID, ea)
                                        frmPayItemExceptions.ListViewSelectedPayitems.Items.Add(lvi)
                                    End If
                                End If
                            Next
                        End If
                        End Using
                    Next
                    LoadAndProcessEntities = True
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Finally
                    myTransaction.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Append runs even when Remove fails; the result is True only when both return True.
    ''' </summary>
    Public Function RemoveAndReplace(lvi As ListViewItem) As Boolean
        RemoveAndReplace = True
        RemoveAndReplace = Remove(lvi)
        If Not Append(lvi) Then
            RemoveAndReplace = False
        End If
    End Function
    Public Function RemoveOnly(lvi As ListViewItem) As Boolean
        RemoveOnly = Remove(lvi)
    End Function
    ''' <summary>
    ''' Strips the row's pay item data from the entity, then reads what xdata is left to choose a
    ''' layer for it; returns False after logging any exception.
    ''' </summary>
    Private Function Remove(lvi As ListViewItem) As Boolean
        Try
            Dim o As ObjectIDEntityAttributes = lvi.Tag
            Dim ea As EntityAttributes = o.ea
            Dim rb As ResultBuffer
            Dim sp = LoadSinglePayitemDataX(ea)
            ' RemoveDataFromObjects hands back a buffer; when that buffer is already disposed, all
            ' three named application sections are deleted outright and the xdata is read again,
            ' with an empty buffer if none is left.
            rb = RemoveDataFromObjects(doc, ea, sp, o.ObjectId)
            If rb.IsDisposed Then
                Dim appNames() As String = {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                If RemoveXData(o.ObjectId, doc, appNames) Then
                    ed_WriteMessage("Pay item data removed from entity.")
                Else
                    ed_WriteMessage("Failed to remove pay item data from entity.")
                End If
                Using myTransaction As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
                    rb = If(myTransaction.GetObject(o.ObjectId, OpenMode.ForRead).XData, New ResultBuffer)
                    myTransaction.Commit()
                End Using
            End If

            ' The remaining xdata is parsed with no particular pay item; when it names a non-blank
            ' layer that can be made current, the entity is moved onto it, otherwise it stays
            ' where it is.
            ea = New EntityAttributes(True).LoadAttributesFromXData(rb, "")
            rb.Dispose()
            If Trim(ea.Layer) <> "" Then
                If SetLayerCurrent(ea.Layer, True) Then
                    isCurrentPayItemLayername = ea.Layer
                    MoveEntitiesToCurrentLayer(o.ObjectId)
                End If
            End If
            ' True once the steps run without exception, whether or not a layer was found.
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Re-runs pay item processing for just this entity, then reads its new xdata and, as in
    ''' Remove, moves the entity to the layer it names.
    ''' </summary>
    Private Function Append(lvi As ListViewItem) As Boolean
        Dim o As ObjectIDEntityAttributes = lvi.Tag
        Try
            ProcessPayItems(doc, New ObjectId() {o.ObjectId}, False)
            Dim ea1 As EntityAttributes
            Using myTransaction As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim acEnt As DBObject = myTransaction.GetObject(o.ObjectId, OpenMode.ForRead)
                    ea1 = New EntityAttributes(True).LoadAttributesFromXData(acEnt.XData, "")
                Finally
                    myTransaction.Commit()
                End Try
            End Using
            If Trim(ea1.Layer) <> "" Then
                If SetLayerCurrent(ea1.Layer, True) Then
                    isCurrentPayItemLayername = ea1.Layer
                    MoveEntitiesToCurrentLayer(o.ObjectId)
                End If
            End If
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' One collection is shared by every getPayItems call and returned itself, so each call clears
    ''' what the previous caller was given.
    ''' </summary>
    Dim PayItems As New Collection
    ''' <summary>
    ''' Converts the xdata to string pairs, keeps only what FilterXDataAppsItems returns, and walks
    ''' those entries in order, collecting pay item values. Entries before any recognised
    ''' application name count as QTO and are ignored.
    ''' </summary>
    Private Function getPayItems(_rb As ResultBuffer) As Collection
        Dim g As Group = Group.QTO
        Dim sp As New StringPairs
        Dim spfiltered As New StringPairs
        Try
            PayItems.Clear()

            spfiltered = XDataToStringPairs(_rb)
            sp = frmMain.FilterXDataAppsItems(spfiltered, False)
            For Each pair As myStringPair In sp
                Select Case pair.String2
                    Case "ZalroRa"
                        g = Group.PELTELIN
                    Case "AeccUiQTOPayItemFormulaParameters"
                        g = Group.QTOParms
                    Case "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaExpression"
                        g = Group.QTO
                    Case Else
                End Select
                ' Any entry containing "adhoc", in any case, moves the group to Adhocs, even after an
                ' application-name match.
                If InStr(pair.String2, "adhoc", CompareMethod.Text) <> 0 Then
                    g = Group.Adhocs
                End If
                ' v is taken from the entry split at "="; it is only used when the entry contains
                ' "PayItem=".
                Dim v As String = getValueByIndex(pair.String2, 1, "=")
                ' For entries "ZalroRa", "PayItem=A", "AeccUiQTOEntityPayItemData", "PayItem=B",
                ' only A is collected: the third entry switches the group to QTO before B is seen.
                Select Case g
                    Case Group.PELTELIN
                        ' Only PELTELIN-group entries containing "PayItem=" with a non-blank value are
                        ' collected. Entries in the other groups are read but not used.
                        If InStr(pair.String2, "PayItem=") <> 0 Then
                            If Trim(v) <> "" Then
                                PayItems.Add(v)
                            End If
                        End If
                    Case Group.Adhocs
                    Case Group.QTO
                    Case Group.QTOParms
                    Case Else
                End Select

            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ' Returned even after an exception, holding whatever values were added before it.
        Return PayItems
    End Function
End Module
End Namespace
