Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace EntityManagerCore
Module modulePayItemExceptions

#Region "Classes, Enummerations, and Structures"

#Region "Classes"

    ''pair of object ID and entity attributes stored in a list view item tag
    Public Class ObjectIDEntityAttributes
        ''' <summary>
        ''' With no arguments, ObjectId keeps its default value and ea stays Nothing until the
        ''' properties are set.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal objectid As ObjectId, ByVal ea As EntityAttributes)
            Me._objectId = objectid
            Me._ea = ea
        End Sub

        Private _objectId As ObjectId
        Public Property ObjectId() As ObjectId
            Get
                Return Me._objectId
            End Get
            Set(ByVal Value As ObjectId)
                Me._objectId = Value
            End Set
        End Property

        Private _ea As EntityAttributes
        Public Property ea() As EntityAttributes
            Get
                Return Me._ea
            End Get
            Set(ByVal Value As EntityAttributes)
                Me._ea = Value
            End Set
        End Property

    End Class

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' The XData section that getPayItems is reading; only PELTELIN pairs supply pay item numbers.
    ''' </summary>
    Private Enum Group
        PELTELIN
        Adhocs
        QTO
        QTOParms
    End Enum

#End Region

#Region "Structures"

#End Region

#End Region

#Region "Declarations"

    ''' <summary>
    ''' Matches entities of any listed type that also carry XData under the application name in
    ''' group code 1001; entities of other types, or without that application's data, are left out.
    ''' </summary>
    Public acTypValArraySelectionFilter_PELTELINApplication() As TypedValue =
    {
        New TypedValue(DxfCode.Operator, "<and"),
        New TypedValue(DxfCode.Operator, "<or"),
        New TypedValue(DxfCode.Start, "LINE"),
        New TypedValue(DxfCode.Start, "LWPOLYLINE"),
        New TypedValue(DxfCode.Start, "POLYLINE"), 'must also filter by polyline properties hairline 1
        New TypedValue(DxfCode.Start, "ELLIPSE"),
        New TypedValue(DxfCode.Start, "SPLINE"),
        New TypedValue(DxfCode.Start, "CIRCLE"),
        New TypedValue(DxfCode.Start, "HATCH"),
        New TypedValue(DxfCode.Start, "ARC"),
        New TypedValue(DxfCode.Start, "INSERT"),
        New TypedValue(DxfCode.Start, "MTEXT"),
        New TypedValue(DxfCode.Start, "MULTILEADER"),
        New TypedValue(DxfCode.Start, "AECC_FEATURE_LINE"),
        New TypedValue(DxfCode.Start, "AECC_AUTO_CORRIDOR_FEATURE_LINE"),
        New TypedValue(DxfCode.Start, "AECC_STRUCTURE"),
        New TypedValue(DxfCode.Operator, "or>"),
        New TypedValue(1001, "ZalroRa"), 'all objects manipulated by ffcm
        New TypedValue(DxfCode.Operator, "and>")
    }

    ''' <summary>
    ''' Shared by every call to getPayItems, which clears and refills this one instance, so a
    ''' returned collection is only valid until the next call.
    ''' </summary>
    Private PayItems As New Microsoft.VisualBasic.Collection

#End Region

#Region "Subs and Functions"

    ''' <summary>
    ''' Creates and shows the dialog only when none is alive, so a second call while it is open does
    ''' nothing.
    ''' </summary>
    Public Sub GetPayItemExceptionsData()
        If frmPayItemExceptions Is Nothing OrElse frmPayItemExceptions.IsDisposed Then
            frmPayItemExceptions = New formPayItemExceptions
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmPayItemExceptions)
        End If
    End Sub

    ''' <summary>
    ''' Scans model space and adds one row for each non-blank pay item that is either not found in
    ''' the database or found with IsSame set True. Returns True only when the scan finishes, but
    ''' rows added before a failure remain in the list.
    ''' </summary>
    Public Function LoadAndProcessEntities() As Boolean
        Dim Success As Boolean = False
        Try

            frmPayItemExceptions.ListViewSelectedPayitems.Items.Clear()
            ' Objects are opened for read only; the Commit in Finally runs even after an
            ' exception.
            Using trx As Transaction = db.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim bt As BlockTable = CType(trx.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim space As BlockTableRecord = CType(trx.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                    'Find all entities with the same value and put them in a collection
                    For Each ID As ObjectId In space
                        Dim entityObject As DBObject = trx.GetObject(ID, OpenMode.ForRead)
                        Dim rb As ResultBuffer = entityObject.XData

                        If Not rb Is Nothing Then
                            Dim tPayItems As Microsoft.VisualBasic.Collection = getPayItems(rb)
                            Dim Count As Integer = 0
                            For Each PayItem As String In tPayItems
                                Count += 1
                                Dim extra As String = ""
                                ' Only the first of several pay items on one entity gets the
                                ' primary note; for an entity holding 3 pay items, rows 2 and 3
                                ' have no prefix.
                                If tPayItems.Count() > 1 And Count = 1 Then
                                    extra = "Pay Item is primary. Replacement may change layer. "
                                End If
                                Dim ea As New EntityAttributes(True)
                                ea = ea.LoadAttributesFromXData(rb, PayItem)
                                Dim IsSame As Boolean = False 'Default to strange when not found
                                ' A row is kept when the lookup fails, or when it succeeds with
                                ' IsSame set True; IsSame True is shown as a differing entry
                                ' below.
                                If Not FindByItemData(ea, False, IsSame) OrElse IsSame Then
                                    If ea.PayItem = "" Then
                                        'do nothing because it it not useful
                                    Else
                                        Dim LVI = New ListViewItem(ID.ToString)
                                        LVI.SubItems.Add(ea.PayItem)
                                        LVI.SubItems.Add(ea.Description)
                                        LVI.SubItems.Add(ea.Layer)
                                        LVI.SubItems.Add(ea.Block)
                                        If IsSame Then
                                            LVI.ForeColor = ForeColorSpecial
                                            extra += "Pay Item found differs from database entry."
                                        Else
                                            LVI.ForeColor = ForeColorNormal
                                            extra += "Pay Item not found."
                                        End If
                                        LVI.SubItems.Add(extra)
                                        ' Remove and Append cast Tag back to
                                        ' ObjectIDEntityAttributes, so every row in this list must
                                        ' carry one.
                                        LVI.Tag = New ObjectIDEntityAttributes(ID, ea)
                                        frmPayItemExceptions.ListViewSelectedPayitems.Items.Add(LVI)
                                    End If
                                End If
                            Next
                        End If
                    Next
                    Success = True
                Catch ex As Autodesk.AutoCAD.Runtime.Exception ' Catch any AutoCAD specific errors
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As System.Exception ' Catch any other exceptions
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Finally
                    trx.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception ' Catch any AutoCAD specific errors
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception ' Catch any other exceptions
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Finally

        End Try
        Return Success

    End Function

    ''' <summary>
    ''' Append still runs when Remove fails, and the result is True only when both succeed.
    ''' </summary>
    Public Function RemoveAndReplace(ByVal lvi As ListViewItem) As Boolean
        RemoveAndReplace = True
        If Remove(lvi) Then
        Else
            RemoveAndReplace = False
        End If
        If Append(lvi) Then
        Else
            RemoveAndReplace = False
        End If

    End Function

    Public Function RemoveOnly(ByVal lvi As ListViewItem) As Boolean
        RemoveOnly = True
        If Remove(lvi) Then
        Else
            RemoveOnly = False
        End If
    End Function

    'private for safety, if its private, then other routines must "remove" it in context.
    Private Function Remove(ByVal lvi As ListViewItem) As Boolean
        Try
            ' A Tag of another type, or Nothing, makes this line or the next throw; the Catch logs
            ' it and the function returns False.
            Dim od As ObjectIDEntityAttributes = CType(lvi.Tag, ObjectIDEntityAttributes)
            ' Both names refer to the same instance; eaAll is only replaced later, from the
            ' remaining XData.
            Dim eaSinglePayItemData As EntityAttributes = od.ea
            Dim eaAll As EntityAttributes = od.ea
            Dim rb As New ResultBuffer
            Dim spSinglePayItemData As StringPairs = LoadSinglePayitemDataX(eaSinglePayItemData)
            rb = RemoveDataFromObjects(doc, eaAll, spSinglePayItemData, od.ObjectId)
            If rb.IsDisposed Then
                'check to see if any remains
                Dim x As String() = New String() {"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}
                ' Strips all three application names from the entity in one call, not only the
                ' data of the selected pay item.
                If RemoveXData(od.ObjectId, doc, x) Then
                    ed_WriteMessage("Pay item data removed from entity.")
                Else
                    ed_WriteMessage("Failed to remove pay item data from entity.")
                End If
            End If
            ' The layer comes from the XData left after removal; when it is blank, the entity
            ' stays on its current layer.
            eaAll = New EntityAttributes(True)
            eaAll = eaAll.LoadAttributesFromXData(rb, "")
            If Trim(eaAll.Layer) = "" Then
            Else
                If SetLayerCurrent(eaAll.Layer, True) Then
                    'do nothing, assumption is made that the object ID is on the SAME layer as the original entity file
                    'maybe this should be a user setting NOT to move, or the user may want to retain existing weird layers
                    isCurrentPayItemLayername = eaAll.Layer
                    MoveEntitiesToCurrentLayer(od.ObjectId)
                End If
            End If
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception ' Catch any AutoCAD specific errors
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception ' Catch any other exceptions
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function

    'private for safety, if its private, then other routines must "append" it in context.
    Private Function Append(ByVal lvi As ListViewItem) As Boolean
        ' This cast is outside the Try, so a bad Tag is thrown to the caller instead of returning
        ' False.
        Dim od As ObjectIDEntityAttributes = CType(lvi.Tag, ObjectIDEntityAttributes)
        Try
            Dim ObjectIDs() As ObjectId = {od.ObjectId}
            ' Pay items must be reapplied before the XData is read back, so that the layer below
            ' reflects the new data.
            ProcessPayItems(doc, ObjectIDs, False)
            Dim eaAll As EntityAttributes
            Using trx As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim entityObject As DBObject = trx.GetObject(od.ObjectId, OpenMode.ForRead)
                    eaAll = New EntityAttributes(True)
                    eaAll = eaAll.LoadAttributesFromXData(entityObject.XData, "")
                Finally
                    trx.Commit()
                End Try
            End Using
            ' A blank layer in the reapplied data leaves the entity where it is.
            If Trim(eaAll.Layer) = "" Then
            Else
                If SetLayerCurrent(eaAll.Layer, True) Then
                    'do nothing, assumption is made that the object ID is on the SAME layer as the original entity file
                    'maybe this should be a user setting NOT to move, or the user may want to retain existing weird layers
                    isCurrentPayItemLayername = eaAll.Layer
                    MoveEntitiesToCurrentLayer(od.ObjectId)
                End If
            End If
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception ' Catch any AutoCAD specific errors
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception ' Catch any other exceptions
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function

#End Region

#Region "Supporting Subs and Functions"

    ''' <summary>
    ''' Pairs are read in order, and Group carries over from one pair to the next until another
    ''' section name appears. Only a PELTELIN pair whose text contains "PayItem=" adds a value.
    ''' </summary>
    Private Function getPayItems(ByVal _rb As ResultBuffer) As Microsoft.VisualBasic.Collection
        ' Starts as QTO, so pairs that come before any section name add nothing.
        Dim Group As Group = Group.QTO
        Dim sp As New StringPairs
        Dim spAll As New StringPairs
        Try
            PayItems.Clear()

            spAll = XDataToStringPairs(_rb)
            sp = frmMain.FilterXDataAppsItems(spAll, False)


            For Each spHit As myStringPair In sp
                Select Case spHit.String2
                    Case "ZalroRa"
                        Group = Group.PELTELIN
                    Case "AeccUiQTOPayItemFormulaParameters" 'order important, subset of above
                        Group = Group.QTOParms
                    Case "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaExpression" 'order important, subset of above
                        Group = Group.QTO
                    Case Else
                        'Not ready to handle
                End Select
                'check for ADHOCS dubp_30a_Adhoc0001='7-4112-3100=ADHOCSECTION'
                If InStr(1, spHit.String2, "adhoc", Microsoft.VisualBasic.CompareMethod.Text) Then
                    Group = Group.Adhocs 'this overrides any other group
                End If
                Dim Selected As String = getValueByIndex(spHit.String2, 1, "=")
                Select Case Group
                    Case Group.PELTELIN
                        If InStr(spHit.String2, "PayItem=") Then
                            If Trim(Selected) = "" Then
                                'do nothing
                            Else
                                ' Added without a key, so a pay item repeated in the XData is
                                ' returned twice and produces two rows.
                                PayItems.Add(Selected)
                            End If
                        End If
                    Case Group.QTOParms
                    Case Group.QTO
                    Case Group.Adhocs

                End Select

            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception ' Catch any AutoCAD specific errors
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception ' Catch any other exceptions
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Finally
        End Try
        ' After an exception, the items gathered so far are still returned.
        Return PayItems
    End Function

#End Region

End Module
End Namespace
