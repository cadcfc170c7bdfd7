' Keeps the drawing's pay item layer in line with a master layer template. GetKnownLayers reads
' every template layer name into lsKnownLayers, in trimmed lower case, and TestLayers and
' isKnownLayer check pay item layers against that list, so GetKnownLayers must run first.
' MoveEntitiesToCurrentLayer calls isPayItemLayerSet, which may take the layer from the checked
' selected item, checks it against the template and the standards rules, and then calls
' SetLayerCurrent. SetLayerCurrent copies a missing layer in through CopyLayerToLocal. Failures
' are logged and returned as False rather than thrown, and some also clear LoopBlockCommand. With
' Option Compare Text, VB's = and <> on strings ignore case here, but List.Contains and
' String.Compare do not.
Option Compare Text

Imports PELTELIN.CADD.Civil3D
Imports PELTELIN.CADD.Standards
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports ACApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports AcCol = Autodesk.AutoCAD.Colors
Imports AcDb = Autodesk.AutoCAD.DatabaseServices
Imports AcGe = Autodesk.AutoCAD.Geometry
Imports AcGi = Autodesk.AutoCAD.GraphicsInterface
Imports AcRx = Autodesk.AutoCAD.Runtime
Imports AcWnd = Autodesk.AutoCAD.Windows

Namespace EntityManagerCore
Module moduleLayers

    ''' <summary>
    ''' Rebuilt by each TestLayers run. It maps a trimmed pay item id to the lower-cased layer name
    ''' found not to be in the template.
    ''' </summary>
    Public slUnknownLayers As SortedList
    ''' <summary>
    ''' Holds the trimmed, lower-cased names of all layers in the template, sorted. It stays Nothing
    ''' until GetKnownLayers runs, and it is left empty when the template can't be read.
    ''' </summary>
    Public lsKnownLayers As List(Of String)
    ''' <summary>
    ''' These hold the layer name and the drawing file name, with extension, from the last failed
    ''' standards check. Both are set just before the layer warning dialog opens.
    ''' </summary>
    Public isValidLayerLayername As String = ""
    Public isValidLayerFilename As String = ""

    ''' <summary>
    ''' Returns False only when the warning setting is on, the standards check rejects the layer for
    ''' this drawing, and the user cancels the warning dialog. A disabled setting, a passing check,
    ''' an accepted dialog or any exception all return True.
    ''' </summary>
    Public Function isLayerValidbyRules(ByVal sLayerName As String) As Boolean
        Try

            '-- Validate current layer assignment against Standards
            If My.Settings.ShowLayerWarning = True Then

                '-- Get filename to test with
                Dim sFileName As String = IO.Path.GetFileNameWithoutExtension(doc.Name)

                '-- Test against Standards
                If Not PELTELIN.CADD.Standards.Layers.IsC3DLayerValid(sLayerName, sFileName) Then
                    ' The standards check is given the drawing name without its extension, while
                    ' the message and the stored file name keep the extension.
                    isValidLayerLayername = sLayerName
                    isValidLayerFilename = IO.Path.GetFileName(doc.Name)
                    ed_WriteMessage("Warning: Layer " & isValidLayerLayername & " not valid for this drawing, " & isValidLayerFilename & ".")
                    Dim rslt As DialogResult
                    Using fLayerWarning As New formLayerWarning
                        rslt = Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, fLayerWarning)
                    End Using
                    ' Any dialog result other than Cancel lets the caller go on with the rejected
                    ' layer.
                    If rslt = DialogResult.Cancel Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try

        ' This is also reached after a logged exception, so an error in the check never blocks the
        ' caller.
        Return True
    End Function

    ''' <summary>
    ''' Makes sure the layer exists in the drawing, copying it from the template if needed, and that
    ''' it is thawed and on. The current layer is left unchanged.
    ''' </summary>
    Public Sub CopyLayerLocal(ByVal sLayerName As String)
        SetLayerCurrent(sLayerName, False)
    End Sub

    ''' <summary>
    ''' Makes a layer usable and, by default, current. If the drawing lacks the layer, it is cloned
    ''' from the template first; the layer is then thawed and turned on. Returns True only when all
    ''' of these steps succeed.
    ''' </summary>
    Public Function SetLayerCurrent(ByVal sLayerName As String, Optional ByVal SetAsDefault As Boolean = True) As Boolean
        ' A blank or whitespace-only name skips all work and reaches the final False. A Nothing
        ' name throws in Trim, which the outer handler logs.
        Try
            '-- If empty layer return False
            If Not sLayerName.Trim() = "" Then

                '-- Set the layer as default
                Using docLock As DocumentLock = doc.LockDocument()
                    ' A full transaction is used because the layer record is opened for write and
                    ' the current layer may change.
                    Using tr As Transaction = db.TransactionManager.StartTransaction()
                        Try
                            '-- Get layer table and see if it has a layer
                            Dim lyTable As LayerTable = TryCast(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)

                            '-- If the drawing does not contain the layer then add it from template
                            If Not lyTable.Has(sLayerName) Then
                                ' If the template has no layer of this name, the method stops here
                                ' with False; the Finally below still commits.
                                If Not CopyLayerToLocal(sLayerName) Then Return False
                            End If

                            '-- Get layer name from current database
                            Dim layerTableRecord As LayerTableRecord = TryCast(tr.GetObject(lyTable(sLayerName), OpenMode.ForWrite), LayerTableRecord)

                            '-- If layer is frozen turn on layer
                            If layerTableRecord.IsFrozen Then layerTableRecord.IsFrozen = False

                            '-- Turn on layer in this drawing
                            layerTableRecord.IsOff = False

                            ' CopyLayerLocal passes False, so only the on/thaw changes apply and
                            ' db.Clayer stays as it was.
                            If SetAsDefault = True Then
                                '-- Make it the default layer
                                db.Clayer = lyTable(sLayerName)
                            End If

                            ' Returning from inside Try still runs the Finally, so the thaw, on
                            ' and current-layer changes are committed.
                            Return True

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                        Catch ex As System.Exception
                            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                        Finally
                            ' The commit runs in every case, including after a logged exception,
                            ' so changes made before a failure are kept.
                            tr.Commit()
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Clones one named layer from the template into the current drawing. Returns True when the
    ''' clone call finishes, and False when the template lacks the layer or any step throws.
    ''' </summary>
    Public Function CopyLayerToLocal(ByVal layerName As String) As Boolean
        ' The template is read into a side database built without default objects. A failed read
        ' throws to the outer handler, which logs it and returns False.
        Try
            '-- Open DWT fot as a database and add the layer to the current drawing
            Using db0 As New Database(False, True)
                ' Use the database object to read the DWG file - opening the file, reading its content
                db0.ReadDwgFile(PELTELINLayerTemplate, FileShare.Read, True, "")

                '-- Lock the current document
                Using docLock As DocumentLock = doc.LockDocument()

                    '-- Start a transaction using the database object of the opened DWG file
                    Dim olTransactionManager As AcDb.TransactionManager = db0.TransactionManager

                    '-- Start a transaction
                    Using olT As Transaction = olTransactionManager.StartOpenCloseTransaction()
                        Try
                            '-- Get layer table
                            Dim LayerTable1 As LayerTable = CType(olT.GetObject(db0.LayerTableId, OpenMode.ForRead, False), LayerTable)

                            '-- Create an ObjectIDCollection to save the objects to clone
                            Dim layerIds As ObjectIdCollection = New ObjectIdCollection()

                            '-- Set the clone source, we need it to be an objectID collection
                            If LayerTable1.Has(layerName) Then
                                ' Exactly one id is cloned. DuplicateRecordCloning.Replace means a
                                ' same-named layer already in the drawing takes the template's
                                ' properties.
                                layerIds.Add(LayerTable1(layerName))
                            Else
                                LayerTable1.Dispose()
                                ed_WriteMessage("Warning: Layer named " + layerName + " not found in default template - " + PELTELINLayerTemplate)
                                Main.Log.Warn("Could not find layer named " + layerName + " in default layer template - " + PELTELINLayerTemplate + ".")
                                ' The lock, the transaction and the side database are still
                                ' released by their Using blocks on this early return.
                                Return False
                            End If

                            ' Create an IDMapping object to save the ids of the objects to clone
                            Dim layerMapping As IdMapping = New IdMapping()

                            '-- Start cloning
                            db0.WblockCloneObjects(layerIds, doc.Database.LayerTableId, layerMapping, DuplicateRecordCloning.Replace, False)

                            LayerTable1.Dispose()

                            Return True

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                        Catch ex As System.Exception
                            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                        Finally
                            ' The transaction belongs to the template database and only reads its
                            ' layer table. The clone writes into the current drawing, which is why
                            ' that drawing was locked.
                            olT.Commit()
                        End Try
                    End Using
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True only when the named layer exists in this drawing and its ObjectId equals db.Clayer. A
    ''' missing layer or any exception gives False.
    ''' </summary>
    Public Function isLayerCurrent(ByVal sLayerName As String) As Boolean
        Try
            Using docLock As DocumentLock = doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                    Try
                        '-- Get layer table and if it has the layer
                        Dim lyTable As LayerTable = TryCast(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)

                        '-- If the layer is in layer table then continue
                        If lyTable.Has(sLayerName) Then
                            '-- If the current drawing database is the same as the specified layer name then
                            If db.Clayer = lyTable(sLayerName) Then Return True
                        End If

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                    Finally
                        tr.Commit()
                    End Try
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Read-only check through an open/close transaction. Returns True only when the drawing's
    ''' layer table holds the name, and False on a miss or an error.
    ''' </summary>
    Public Function isLayerInDrawing(ByVal sLayerName As String) As Boolean
        Try
            Using docLock As DocumentLock = doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                    Try
                        '-- Get layer table and if it has the layer
                        Dim lyTable As LayerTable = TryCast(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)

                        '-- If the layer is in layer table then continue
                        If lyTable.Has(sLayerName) Then Return True

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                    Finally
                        tr.Commit()
                    End Try
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Matches against lsKnownLayers in the same trimmed, lower-case form that GetKnownLayers
    ''' stores. For example, " C-Road " becomes "c-road".
    ''' </summary>
    Private Function isKnownLayer(ByVal name As String) As Boolean

        Try

            ' If GetKnownLayers has not run, lsKnownLayers is Nothing and Contains throws. That is
            ' swallowed here, so the result is False, as for an unknown layer.
            Return lsKnownLayers.Contains(Trim(name).ToLower)
        Catch
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns the pay item id of the selected pay item's EntityAttributes tag. It gives "" when
    ''' there is no selection, no tag, a tag of another type, or an exception. The id is used only
    ''' to make the log messages more specific.
    ''' </summary>
    Private Function GetCurrentPayitemId() As String
        Dim retVal As String = ""
        Try
            If SelectedPayitem IsNot Nothing Then
                If SelectedPayitem.Tag IsNot Nothing Then
                    Dim ent As EntityAttributes = TryCast(SelectedPayitem.Tag, EntityAttributes)
                    If ent IsNot Nothing Then
                        Return ent.PayItem
                    End If
                End If
            End If
        Catch
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' When testing is requested, the selected-items list is active, and both the warning setting
    ''' and its flag are set, this takes the first checked selected pay item. It makes that item the
    ''' current pay item, shows the warning once, and clears the flag.
    ''' </summary>
    Public Sub SelectedPayItemsActiveWarning(Optional ByVal TestSelectedItemsWarning As Boolean = True)
        If TestSelectedItemsWarning = True AndAlso isSelectedPayitemList() Then
            '-- If warning is enabled, show it, only show once
            If ShowSelectedPayitemsWarning AndAlso ShowSelectedPayitemsWarningFlag Then
                Dim lvi As ListViewItem

                If frmMain.ListViewSelectedPayitems.CheckedItems IsNot Nothing Then
                    lvi = frmMain.ListViewSelectedPayitems.CheckedItems(0)
                    Dim ent As EntityAttributes
                    ' A checked row's Tag is either the EntityAttributes itself or another
                    ' ListViewItem whose own Tag holds it, so both shapes are unwrapped.
                    If lvi.Tag.GetType = GetType(ListViewItem) Then
                        ent = CType(DirectCast(lvi.Tag, ListViewItem).Tag, EntityAttributes)
                    Else
                        ent = CType(lvi.Tag, EntityAttributes)
                    End If
                    SelectedPayitem = lvi
                    ' This overwrites the pay item layer, so isPayItemLayerSet goes on with the
                    ' checked item's layer rather than the one it had before the call.
                    isCurrentPayItemLayername = ent.Layer

                    '-- Show warning
                    ' ShowSelectedPayitemsWarningFlag is cleared after the dialog, so the warning
                    ' appears at most once while the flag stays False.
                    Using fWarning As New formWarnSelectedPayitems
                        ACApp.ShowModalDialog(frmMain, fWarning)
                    End Using

                    '-- Just do it once
                    ShowSelectedPayitemsWarningFlag = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the current pay item's layer can be made current, and does so. For example,
    ''' a layer missing from the drawing but found in the template, and passing the rules, is copied
    ''' in and made current, giving True. An unknown layer, a cancelled rules warning, or a failed
    ''' SetLayerCurrent clears LoopBlockCommand and returns False.
    ''' </summary>
    Public Function isPayItemLayerSet(Optional ByVal TestSelectedItemsWarning As Boolean = True) As Boolean
        '-- Warn user if they are still in select item mode

        SelectedPayItemsActiveWarning(TestSelectedItemsWarning)

        '-- Are they still using the default layer?
        If isCurrentPayItemLayername Is Nothing OrElse isCurrentPayItemLayername = "" Then
            ' An empty pay item layer is not an error. It logs a notice and returns True without
            ' touching the current layer, so callers keep whatever layer is current.
            Dim currentPayitemId As String = GetCurrentPayitemId()
            ed_WriteMessage("Warning: No layer associated with current pay item.")
            If currentPayitemId <> "" Then Main.Log.Info("No layer associated with pay item """ & currentPayitemId & """.")
            Return True
        End If

        '-- If the pay item layer is not in the drawing we need to check it
        If Not isLayerInDrawing(isCurrentPayItemLayername) Then

            '-- If not current layer
            If Not isLayerCurrent(isCurrentPayItemLayername) Then

                '-- If the known layer does not contain the layer
                If isKnownLayer(isCurrentPayItemLayername) = False Then
                    ' A layer missing from the drawing can't be current, because isLayerCurrent
                    ' needs the table to hold it. So every missing layer reaches this template
                    ' lookup.
                    Dim currentPayitemId As String = GetCurrentPayitemId()
                    ed_WriteMessage("Error: Layer """ & isCurrentPayItemLayername & """ not found in PELTELIN master template.")
                    If currentPayitemId = "" Then
                        Main.Log.Error("Layer """ & isCurrentPayItemLayername & """ not found in PELTELIN master template.")
                    Else
                        Main.Log.Error("Pay item """ & currentPayitemId & """ layer """ & isCurrentPayItemLayername & """ not found in PELTELIN master template.")
                    End If
                    ' Clearing LoopBlockCommand tells the command loop to stop after this failure.
                    LoopBlockCommand = False
                    Return False
                Else
                    '-- If the layer is not valid by Standards rules
                    If Not isLayerValidbyRules(isCurrentPayItemLayername) Then
                        ' The user cancelled the standards warning, so the layer is not copied in
                        ' or made current. Layers already in the drawing skip the rules check
                        ' entirely.
                        LoopBlockCommand = False
                        Return False
                    End If
                End If
            End If
        End If

        '-- The layer is in this drawing and ready for use.
        If Not SetLayerCurrent(isCurrentPayItemLayername, True) Then
            ' SetLayerCurrent also fails on a template clone error, so a known layer can still end
            ' here with False.
            LoopBlockCommand = False
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Puts one entity on the pay item layer. It returns False if the layer could not be set;
    ''' otherwise it returns True when the entity was processed or the error status was 331.
    ''' </summary>
    Public Function MoveEntitiesToCurrentLayer(ByVal cObjectId As ObjectId) As Boolean

        Dim exists As Boolean = False

        ' Besides the checks, this step makes the pay item layer current, and the entity is then
        ' moved to db.Clayer.
        If Not isPayItemLayerSet(True) Then
            Return False
        End If

        Try
            Using docLock As DocumentLock = doc.LockDocument()
                Try
                    '-- Get the block definition
                    Using tr As Transaction = doc.TransactionManager.StartTransaction()
                        Try
                            ' The entity is reassigned only when its layer name differs from the
                            ' pay item layer name. String.Compare here is case-sensitive despite
                            ' Option Compare Text. With an empty pay item layer the names always
                            ' differ, so the entity moves to whatever layer is current.
                            Dim curEnt As Entity = tr.GetObject(cObjectId, OpenMode.ForWrite)

                            '-- Get the current layer name
                            Dim layTableRecord As LayerTableRecord = tr.GetObject(curEnt.LayerId, OpenMode.ForRead)

                            '-- If the layer categories are no the same then set the object to the current layer
                            If String.Compare(isCurrentPayItemLayername, layTableRecord.Name()) <> 0 Then
                                '-- Set entity to Layer
                                curEnt.LayerId = doc.Database.Clayer
                            End If

                            '-- Get the current layer name
                            layTableRecord = tr.GetObject(curEnt.LayerId, OpenMode.ForRead)

                            '-- set return value
                            exists = True

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            ' An AutoCAD exception with error status 331 still counts as success
                            ' and is not logged; any other status is logged and leaves the result
                            ' False.
                            If ex.ErrorStatus = 331 Then
                                exists = True
                            Else
                                Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                            End If
                        Catch ex As System.Exception
                            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                        Finally
                            tr.Commit()
                        End Try
                    End Using
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try

        ' The transaction commits in its Finally even after a logged error, so a layer change
        ' already made stays in place.
        Return exists
    End Function

    ''' <summary>
    ''' Checks each pay item row that has a numeric pay item and a non-empty layer against
    ''' lsKnownLayers. Unknown layers are recorded in slUnknownLayers, and an entry in
    ''' slLayerExceptions can replace a layer on the row.
    ''' </summary>
    Public Sub TestLayers()
        ed_WriteMessage("Testing pay item layers...")
        Dim layername As String = ""
        ' Each run starts a new table, so results from a previous run are dropped.
        slUnknownLayers = New SortedList
        Dim ea As EntityAttributes
        ' This flag is set when a missing-layer warning has been logged, so the closing "all
        ' found" message appears only when none were logged.
        Dim bLayersOK As Boolean = False
        Try
            For Each itm As ListViewItem In frmMain.ListViewPayitems.Items
                ea = TryCast(itm.Tag, EntityAttributes)
                If ea IsNot Nothing Then
                    layername = Trim(ea.Layer).ToLower
                    If isNumber(ea.PayItem) Then
                        If layername <> "" Then
                            ' The pay item check stops the same pay item from being examined
                            ' again, since SortedList.Add throws on a duplicate key.
                            If Not lsKnownLayers.Contains(layername) And Not slUnknownLayers.Contains(Trim(ea.PayItem)) Then
                                Dim e0 As myStringPair
                                If slLayerExceptions.Contains(Trim(ea.PayItem)) Then
                                    e0 = CType(slLayerExceptions(Trim(ea.PayItem)), myStringPair)
                                    ' The exception applies only when its first string matches the
                                    ' row's layer, ignoring case. The row's layer and its column 2
                                    ' text are then replaced by the second string.
                                    If e0.String1.ToLower = layername Then
                                        ea.Layer = e0.String2
                                        itm.SubItems(2).Text = e0.String2
                                        If lsKnownLayers.Contains(e0.String2.ToLower) Then
                                            ' If the replacement layer is in the template, the pay
                                            ' item is not recorded as unknown. Otherwise it is
                                            ' recorded below under its original layer name.
                                            Continue For
                                        End If
                                    End If
                                Else
                                    ' Only pay items without an exception entry log a warning. A
                                    ' non-matching exception, or an unknown replacement, is
                                    ' recorded silently.
                                    Main.Log.Warn("Pay item """ & ea.PayItem & """ layer """ & layername.ToUpper & """ not found in PELTELIN master template.")
                                    bLayersOK = True
                                End If
                                ' The stored value is the lower-cased layer read from the row
                                ' before any replacement.
                                slUnknownLayers.Add(Trim(ea.PayItem), layername)
                            End If
                        End If
                    End If
                End If
            Next

            ' Exceptions thrown inside the loop skip this summary and the finished message; they
            ' are only logged.
            If Not bLayersOK Then Main.Log.Info("All pay item layers found as expected.")

            ed_WriteMessage("Testing pay item layers finished.")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds lsKnownLayers from the template's layer table. It must run before TestLayers and
    ''' isPayItemLayerSet can recognise any layer.
    ''' </summary>
    Public Sub GetKnownLayers()

        ' The list is replaced before reading, so a failed read leaves it empty rather than
        ' Nothing, and every later known-layer check returns False.
        lsKnownLayers = New List(Of String)

        Try
            ed_WriteMessage("Reading layers from " + PELTELINLayerTemplate + "...")
            Main.Log.Info("Reading layers from " + PELTELINLayerTemplate + ".")

            ' Create a temporary database and read in the DWG file
            Using db0 As New Database(False, True)

                ' Use the database object to read the DWG file - opening the file, reading its content
                db0.ReadDwgFile(PELTELINLayerTemplate, FileShare.Read, True, "")

                ' Start a transaction using the database object of the opened DWG file
                Dim olTransactionManager As AcDb.TransactionManager = db0.TransactionManager

                ' Start a transaction
                Using olT As Transaction = olTransactionManager.StartTransaction()
                    Try
                        ' Get the current layer table
                        Dim LayerTable1 As LayerTable = CType(olT.GetObject(db0.LayerTableId, OpenMode.ForRead, False), LayerTable)

                        Dim LayerRecord As LayerTableRecord
                        For Each LayerID As ObjectId In LayerTable1
                            ' Records are fetched through the side database's transaction manager,
                            ' whose top transaction is olT, so they are tied to olT.
                            LayerRecord = CType(olTransactionManager.GetObject(LayerID, OpenMode.ForRead, False), LayerTableRecord)
                            ' Names are trimmed and lower-cased, because List.Contains is
                            ' case-sensitive and every lookup in this module uses the same form.
                            lsKnownLayers.Add(Trim(LayerRecord.Name).ToLower)
                        Next
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
                    Finally
                        olT.Commit()
                    End Try
                End Using
            End Using

            ' Sort the catalog of known layers
            lsKnownLayers.Sort()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + Reflection.MethodBase.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try
    End Sub

End Module

End Namespace
