' Keeps drawing layers in step with pay items, using a template drawing as the source of allowed
' layers. GetKnownLayers loads the template's layer names, trimmed and lowercased, into
' lsKnownLayers. isKnownLayer and TestLayers read that list, so GetKnownLayers has to run first.
' isPayItemLayerSet is the gate before drawing: it checks the pay item layer held in
' isCurrentPayItemLayername against the drawing, the known list and the file-name rules.
' SetLayerCurrent then copies the layer in through CopyLayerToLocal when it is missing, thaws it,
' turns it on and makes it current, and each False return from the gate clears LoopBlockCommand.
' With Option Compare Text, every = and <> between strings here ignores case, while List.Contains,
' SortedList keys and String.Compare do not.
Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports PELTELIN.CADD.Standards

Namespace EntityManager
Module moduleLayers

    ''' <summary>
    ''' Rebuilt by each TestLayers run. It holds one entry per pay item whose layer could not be
    ''' matched to the template, keyed by the trimmed pay item id, with the lowercased layer name as
    ''' the value.
    ''' </summary>
    Public slUnknownLayers As SortedList
    ''' <summary>
    ''' Holds the template's layer names, trimmed and lowercased, and stays Nothing until
    ''' GetKnownLayers runs. Lookups must lowercase their key, because Contains compares
    ''' case-sensitively.
    ''' </summary>
    Public lsKnownLayers As List(Of String)

    ''' <summary>
    ''' Holds the last layer rejected by isLayerValidbyRules, and the field below holds the
    ''' drawing's file name with extension. Both keep their old values when a layer passes.
    ''' </summary>
    Public isValidLayerLayername As String = ""
    Public isValidLayerFilename As String = ""

    ''' <summary>
    ''' Only while the ShowLayerWarning setting is on, asks Layers.IsC3DLayerValid whether the layer
    ''' fits this drawing, judged by the file name without extension. A rejected layer is reported
    ''' and formLayerWarning is shown, and only a Cancel result returns False. The setting being
    ''' off, any other dialog result, and any exception (which is logged) all return True.
    ''' </summary>
    Public Function isLayerValidbyRules(sLayerName As String) As Boolean
        Try

            If My.Settings.ShowLayerWarning = True Then
                Dim sDwgFileName As String = Path.GetFileNameWithoutExtension(doc.Name)

                If Layers.IsC3DLayerValid(sLayerName, sDwgFileName) = False Then

                    isValidLayerLayername = sLayerName
                    isValidLayerFilename = Path.GetFileName(doc.Name)

                    moduleUtilities.ed_WriteMessage("Warning: Layer " & isValidLayerLayername & " not valid for this drawing, " & isValidLayerFilename & ".")

                    Dim frmLayerWarning As New formLayerWarning

                    If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, frmLayerWarning) = DialogResult.Cancel Then Return False
                    Return True
                End If
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Makes sure the layer exists in the drawing, copying it from the template if needed, and is
    ''' thawed and on, without changing the current layer. The result is dropped.
    ''' </summary>
    Public Sub CopyLayerLocal(sLayerName As String)
        SetLayerCurrent(sLayerName, False)
    End Sub


    ''' <summary>
    ''' Returns True only after the layer is present, thawed and on, and also current when
    ''' SetAsDefault is True. A blank or whitespace name returns False before the document is
    ''' touched. A Nothing name makes Trim throw, which the outer handler logs before returning
    ''' False.
    ''' </summary>
    Public Function SetLayerCurrent(sLayerName As String, Optional SetAsDefault As Boolean = True) As Boolean
        Try
            If sLayerName.Trim = "" Then
                Return False
            End If

            ' The lock and transaction cover both the possible copy from the template and the
            ' edits to the layer record.
            Using Docloclk As DocumentLock = doc.LockDocument
                Using db_trans As Transaction = db.TransactionManager.StartTransaction()

                    Try

                        Dim layertbl As LayerTable = db_trans.GetObject(db.LayerTableId, OpenMode.ForRead)

                        ' A layer missing from the drawing is cloned in from the template. If the
                        ' template lacks it too, False is returned.
                        If Not layertbl.Has(sLayerName) Then
                            'There is no layer with this name
                            If CopyLayerToLocal(sLayerName) = False Then Return False
                        End If

                        Dim layerTblRec As LayerTableRecord = db_trans.GetObject(layertbl.Item(sLayerName), OpenMode.ForWrite)

                        ' The layer is thawed before it is made current, since AutoCAD does not
                        ' accept a frozen layer as the current layer.
                        If layerTblRec.IsFrozen = True Then
                            layerTblRec.IsFrozen = False
                        End If

                        ' The layer is turned on every time, so entities drawn on it are visible
                        ' even if it was off.
                        layerTblRec.IsOff = False

                        If SetAsDefault Then
                            db.Clayer = layertbl.Item(sLayerName)

                        End If


                        Return True
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
                    Finally
                        ' Commit is in Finally, so a thaw or turn-on made before an exception
                        ' still reaches the drawing. The Finally also runs before any Return
                        ' inside the Try hands back its value.
                        db_trans.Commit()
                    End Try

                End Using

            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
        End Try

        ' This line is reached only after an exception was caught and logged at either level.
        Return False

    End Function

    ''' <summary>
    ''' Clones one layer record from the template drawing into the active document's layer table.
    ''' The template is read into a separate database with no document, opened with FileShare.Read.
    ''' It returns True after the clone, and False when the template has no layer of that name or
    ''' any step throws (logged).
    ''' </summary>
    Public Function CopyLayerToLocal(layerName As String) As Boolean
        Try

            Using otherdb As New Database(False, True)

                otherdb.ReadDwgFile(PELTELINLayerTemplate,
                              System.IO.FileShare.Read, True, "")
                ' The active document is locked because WblockCloneObjects writes into its layer
                ' table. The transaction below belongs to the template database, not to the
                ' drawing.
                Using Docloclk As DocumentLock = doc.LockDocument

                    Using tr As Transaction = otherdb.TransactionManager.StartOpenCloseTransaction()

                        Try
                            Dim layerTable As LayerTable =
                                    DirectCast(tr.GetObject(otherdb.LayerTableId,
                                                      OpenMode.ForRead, False), LayerTable)

                            Dim layerId As ObjectId

                            Dim acObjIdColl As New ObjectIdCollection()

                            ' If the layer is not in the template, it's an error
                            If layerTable.Has(layerName) Then

                                layerId = layerTable.Item(layerName)

                                acObjIdColl.Add(layerId)

                            Else
                                layerTable.Dispose()

                                ' A layer missing from the template is reported on the command
                                ' line and in the log as a warning, and the caller gets False.
                                ed_WriteMessage("Warning: Layer named " & layerName & " not found in default template - " & PELTELINLayerTemplate)
                                Main.Log.Warn("Could not find layer named " & layerName & " in default layer template - " & PELTELINLayerTemplate & ".")


                                Return False
                            End If


                            Dim mapping As New IdMapping()


                            ' With DuplicateRecordCloning.Replace, a same-named layer already in
                            ' the target would be overwritten by the template's version.
                            ' SetLayerCurrent calls this only when the name is absent, so there it
                            ' just adds the record.
                            otherdb.WblockCloneObjects(acObjIdColl, doc.Database.LayerTableId,
                                                    mapping, DuplicateRecordCloning.Replace, False)

                            layerTable.Dispose()

                            Return True
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

                        Catch ex As System.Exception
                            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
                        Finally
                            ' Committing here only closes what the transaction opened in the
                            ' template database. Nothing is saved back to the template file.
                            tr.Commit()
                        End Try
                    End Using
                End Using

            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the name exists in the drawing and its record id equals the current
    ''' layer (CLAYER). Has is checked first because Item throws for a missing name. Missing names
    ''' and exceptions give False.
    ''' </summary>
    Public Function isLayerCurrent(sLayerName As String) As Boolean
        Try


            Using Docloclk As DocumentLock = doc.LockDocument
                Using trans As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                    Try

                        Dim layertbl As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForRead)

                        If layertbl.Has(sLayerName) AndAlso
                    db.Clayer = layertbl.Item(sLayerName) Then
                            Return True
                        End If

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
                    Finally
                        trans.Commit()
                    End Try

                End Using
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the drawing's layer table holds the name. Every other outcome,
    ''' including a logged exception, gives False, and the Finally commit runs before the early
    ''' Return.
    ''' </summary>
    Public Function isLayerInDrawing(sLayerName As String) As Boolean

        Try

            Using Docloclk As DocumentLock = doc.LockDocument
                Using db_trans As Transaction = db.TransactionManager.StartOpenCloseTransaction()

                    Try

                        Dim layertbl As LayerTable = db_trans.GetObject(db.LayerTableId, OpenMode.ForRead)

                        If layertbl.Has(sLayerName) Then Return True

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
                    Finally
                        db_trans.Commit()
                    End Try

                End Using
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Trims and lowercases the name to match how GetKnownLayers stored it. Any exception, such as
    ''' lsKnownLayers still being Nothing, is swallowed and gives False, which callers treat as an
    ''' unknown layer.
    ''' </summary>
    Private Function isKnownLayer(name As String) As Boolean
        Try

            Return lsKnownLayers.Contains(Trim(name).ToLower)

        Catch
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns the pay item id from SelectedPayitem's Tag. It returns "" when there is no selection
    ''' or Tag, or when the Tag is not EntityAttributes itself, so a wrapping ListViewItem also
    ''' yields "". The id is used only to add detail to log lines.
    ''' </summary>
    Private Function GetCurrentPayitemId() As String
        Try

            If Not SelectedPayitem Is Nothing AndAlso SelectedPayitem.Tag IsNot Nothing Then
                Dim oEntAttr As EntityAttributes

                oEntAttr = TryCast(SelectedPayitem.Tag, EntityAttributes)
                If Not oEntAttr Is Nothing Then
                    Return oEntAttr.PayItem
                End If
            End If

        Catch
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Runs only when the selected-pay-items list is in use and both warning switches are on. It
    ''' takes the first checked entry as the current pay item and copies its layer into
    ''' isCurrentPayItemLayername. It then shows formWarnSelectedPayitems and clears
    ''' ShowSelectedPayitemsWarningFlag, so later calls skip this block while the flag stays False.
    ''' </summary>
    Public Sub SelectedPayItemsActiveWarning(Optional TestSelectedItemsWarning As Boolean = True)

        If TestSelectedItemsWarning AndAlso isSelectedPayitemList() AndAlso
            ShowSelectedPayitemsWarning AndAlso ShowSelectedPayitemsWarningFlag _
            AndAlso Not frmMain.ListViewSelectedPayitems.CheckedItems Is Nothing Then

            Dim listitem As ListViewItem = frmMain.ListViewSelectedPayitems.CheckedItems(0)  'list item is the payitem

            Dim oEntAttr As EntityAttributes

            ' A checked entry's Tag is either a ListViewItem whose own Tag holds the
            ' EntityAttributes, or the EntityAttributes directly. One level of wrapping is
            ' removed.
            If listitem.Tag.GetType Is GetType(ListViewItem) Then
                oEntAttr = DirectCast(DirectCast(listitem.Tag, ListViewItem).Tag, EntityAttributes)

            Else
                oEntAttr = DirectCast(listitem.Tag, EntityAttributes)
            End If

            SelectedPayitem = listitem
            isCurrentPayItemLayername = oEntAttr.Layer

            Dim fLayerInfo = New formWarnSelectedPayitems
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, fLayerInfo)
            ShowSelectedPayitemsWarningFlag = False
        End If
    End Sub

    ''' <summary>
    ''' Gate run before drawing: True lets the caller go on. A layer already in the drawing skips
    ''' the template and rule checks. A layer not in the drawing must be known and pass the rules,
    ''' and either way it is finally made current.
    ''' </summary>
    Public Function isPayItemLayerSet(Optional TestSelectedItemsWarning As Boolean = True) As Boolean

        SelectedPayItemsActiveWarning(TestSelectedItemsWarning)

        ''Check if layer is set
        If IsNothing(isCurrentPayItemLayername) OrElse
            isCurrentPayItemLayername = "" Then

            ' An empty or Nothing layer name is not a failure. It is reported, True is returned
            ' and the current layer is left as it is, so drawing continues on whatever layer is
            ' current.
            Dim sPayitem As String = GetCurrentPayitemId()

            ed_WriteMessage("Warning: No layer associated with current pay item.")
            If Not sPayitem = "" Then
                Main.Log.Info("No layer associated with pay item """ & sPayitem & """.")
            End If

            Return True
        End If

        ''Check if layer is known

        If False = isLayerInDrawing(isCurrentPayItemLayername) AndAlso
            False = isLayerCurrent(isCurrentPayItemLayername) Then

            ' This point is reached only for a layer absent from the drawing, which
            ' SetLayerCurrent would have to copy from the template, so the layer must be in the
            ' template list.
            If False = isKnownLayer(isCurrentPayItemLayername) Then
                Dim sPayitem As String = GetCurrentPayitemId()

                ed_WriteMessage("Error: Layer """ & isCurrentPayItemLayername & """ not found in PELTELIN master template.")

                If sPayitem = "" Then
                    Main.Log.Error("Layer """ & isCurrentPayItemLayername &
                                   """ not found in PELTELIN master template.")
                Else
                    Main.Log.Error("Pay item """ & sPayitem & """ layer """ & isCurrentPayItemLayername &
                                   """ not found in PELTELIN master template.")
                End If


                LoopBlockCommand = False
                Return False
            End If

            ' The rule check applies only to layers about to be brought in from the template.
            ' Layers already in the drawing are not checked again.
            If isLayerValidbyRules(isCurrentPayItemLayername) = False Then

                LoopBlockCommand = False
                Return False
            End If

        End If

        ' This also runs for layers already in the drawing, so a frozen or off pay item layer is
        ' thawed and turned on before it becomes current.
        If SetLayerCurrent(isCurrentPayItemLayername, True) = False Then
            LoopBlockCommand = False
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs the pay item gate, then puts the entity on the current layer unless it already sits on
    ''' a layer named exactly isCurrentPayItemLayername. It returns False when the gate fails or the
    ''' edit throws.
    ''' </summary>
    Public Function MoveEntitiesToCurrentLayer(cObjectId As ObjectId) As Boolean

        If False = isPayItemLayerSet() Then
            Return False
        End If

        Dim acresulttype As Boolean = False

        Try

            Using Docloclk As DocumentLock = doc.LockDocument
                Try
                    Using acTrans As Transaction = doc.TransactionManager.StartTransaction()

                        Try
                            Dim oEntity As Entity = acTrans.GetObject(cObjectId, OpenMode.ForWrite)
                            Dim oLayerTblRec As LayerTableRecord = acTrans.GetObject(oEntity.LayerId, OpenMode.ForRead)
                            ' String.Compare returns an Integer that If reads as True when
                            ' nonzero, and it is case-sensitive. For example, pay item layer
                            ' "C-EDGE" against an entity on "c-edge" gives nonzero, so LayerId is
                            ' reassigned. With no pay item layer set, the entity goes to whatever
                            ' layer is current.
                            If String.Compare(isCurrentPayItemLayername, oLayerTblRec.Name) Then
                                oEntity.LayerId = doc.Database.Clayer
                            End If
                            oLayerTblRec = acTrans.GetObject(oEntity.LayerId, OpenMode.ForRead)

                            acresulttype = True

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            ' An AutoCAD exception with error status 331 still counts as success
                            ' and is not logged. Any other AutoCAD error is logged and leaves the
                            ' result False.
                            If ex.ErrorStatus = 331 Then
                                acresulttype = True
                            Else
                                Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                        " Reason: " & ex.Message)
                            End If

                        Catch ex As System.Exception
                            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
                        Finally
                            ' Commit is in Finally, so a layer change made before an exception is
                            ' kept.
                            acTrans.Commit()
                        End Try
                    End Using

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
                End Try

            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
        End Try

        Return acresulttype
    End Function

    ''' <summary>
    ''' Checks every pay item in ListViewPayitems against the template layers and rebuilds
    ''' slUnknownLayers. Only items with a numeric id and a non-empty layer are checked, and each id
    ''' is recorded once. An entry in slLayerExceptions for the id can rename the layer on the item
    ''' and in the list's third column.
    ''' </summary>
    Public Sub TestLayers()
        ed_WriteMessage("Testing pay item layers...")
        Dim tmpLayer As String = ""

        slUnknownLayers = New SortedList
        Dim pi As EntityAttributes
        Dim testfail As Boolean = False

        Try

            For Each l As ListViewItem In frmMain.ListViewPayitems.Items

                pi = TryCast(l.Tag, EntityAttributes)
                If pi IsNot Nothing Then
                    tmpLayer = Trim(pi.Layer).ToLower

                    ' The slUnknownLayers check keeps the Add below from throwing on a repeated
                    ' pay item id.
                    If isNumber(pi.PayItem) AndAlso Not tmpLayer = "" AndAlso
                           (Not lsKnownLayers.Contains(tmpLayer) And Not slUnknownLayers.Contains(Trim(pi.PayItem))) Then

                        If slLayerExceptions.Contains(Trim(pi.PayItem)) Then
                            Dim slrs As myStringPair = slLayerExceptions.Item(Trim(pi.PayItem))
                            ' For example, item "1234" on " C-Old " gives tmpLayer "c-old". With
                            ' the pair ("C-OLD", "C-NEW") the names match, so the item and column
                            ' 2 become "C-NEW", and if "c-new" is known the item is skipped.
                            ' Otherwise the item is recorded below without a warning.
                            If slrs.String1.ToLower = tmpLayer Then 'convert only if not already converted
                                pi.Layer = slrs.String2
                                l.SubItems(2).Text = slrs.String2
                                If lsKnownLayers.Contains(slrs.String2.ToLower) Then
                                    Continue For
                                End If
                            End If

                        Else
                            Main.Log.Warn("Pay item """ & pi.PayItem & """ layer """ & tmpLayer.ToUpper & """ not found in PELTELIN master template.")
                            testfail = True
                        End If

                        ' The value stored is the lowercased layer as it stood before any renaming
                        ' by an exception pair.
                        slUnknownLayers.Add(Trim(pi.PayItem), tmpLayer)
                    End If
                End If
            Next

            ' testfail is set only on the path with no exception entry, so this summary reflects
            ' only those warnings.
            If testfail = False Then
                Main.Log.Info("All pay item layers found as expected.")
            End If

            ed_WriteMessage("Testing pay item layers finished.")


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                    " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces lsKnownLayers with the trimmed, lowercased names of every layer in the template,
    ''' then sorts them. On a failure the error is logged and the list keeps whatever was read
    ''' before it, so it is empty rather than Nothing.
    ''' </summary>
    Public Sub GetKnownLayers()

        lsKnownLayers = New List(Of String)

        Try
            ed_WriteMessage("Reading layers from " & PELTELINLayerTemplate & "...")
            Main.Log.Info("Reading layers from " & PELTELINLayerTemplate & ".")

            ' This local db hides the db used elsewhere in the module, so up to End Using it
            ' refers to the template database.
            Using db As New Database(False, True)
                db.ReadDwgFile(PELTELINLayerTemplate, _
                                System.IO.FileShare.Read, True, "")

                Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager


                Using tr As Transaction = tm.StartTransaction()

                    Try

                        Dim layerTable As LayerTable =
                            tr.GetObject(db.LayerTableId, OpenMode.ForRead, False)


                        For Each layerId As ObjectId In layerTable

                            Dim oDefLayer As LayerTableRecord =
                            tm.GetObject(layerId, OpenMode.ForRead, False)


                            lsKnownLayers.Add(Trim(oDefLayer.Name).ToLower)
                        Next


                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                            " Reason: " & ex.Message)

                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                            " Reason: " & ex.Message)
                    Finally
                        tr.Commit()
                    End Try
                End Using
            End Using

            ' Sorting is skipped only when an exception reaches the outer handler.
            lsKnownLayers.Sort()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                            " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                            " Reason: " & ex.Message)
        End Try
    End Sub


End Module
End Namespace
