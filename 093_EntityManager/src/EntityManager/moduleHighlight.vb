Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManager
Module moduleHighlight

    ''' <summary>
    ''' Walks model space, clears every highlight, then highlights entities according to
    ''' DrawableDisplayState. Objects without ZalroRa XData, objects with it, or objects matching
    ''' the selected pay items are highlighted. When the select menu item is checked, the
    ''' highlighted set also becomes the implied selection.
    ''' </summary>
    Public Sub HighLightOnly()
        Try
            ' New collection for all Block Entities objectid before selection...
            Dim colBlocksObjectId As New ObjectIdCollection
            ' Entities are opened for write from a modeless form, so the document must be locked
            ' first.
            Using acDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = doc.LockDocument()
                doc.TransactionManager.FlushGraphics()

                Dim _payName As String = ""

                Dim _blockEntity As Boolean = False
                Using acTrans As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                    Try
                        ' Clears the old selection first, so nothing stale remains when no entity
                        ' matches.
                        If frmMain.ToolStripMenuItemSelectEntities.Checked Then ed.SetImpliedSelection(New ObjectId() {})

                        Dim acBlockTable As BlockTable

                        acBlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                        Dim modelSpaceRecord As BlockTableRecord

                        modelSpaceRecord = acTrans.GetObject(acBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                        Dim item As ObjectId
                        For Each item In modelSpaceRecord
                            Dim acEnt As Entity
                            acTrans.GetObject(item, OpenMode.ForRead) ' Get current entity item before Write
                            acEnt = acTrans.GetObject(item, OpenMode.ForWrite, False, True) ' Retrieve objectid in writable mode

                            If Not IsDBNull(acEnt) Then

                                ' Every entity is unhighlighted first, so highlights left by a
                                ' previous display state are removed.
                                acEnt.Unhighlight()

                                Dim acXDRB1 As ResultBuffer = acEnt.GetXDataForApplication("ZalroRa")
                                If acXDRB1 IsNot Nothing Then acXDRB1.Dispose()
                                If acXDRB1 Is Nothing Then
                                    If DrawableDisplayState = DrawableState.HightlightObjectsWithoutPayItems Then
                                        acEnt.Highlight()
                                        colBlocksObjectId.Add(item)
                                    End If
                                Else
                                    If DrawableDisplayState = DrawableState.HightlightObjectsWithPayItems Then
                                        acEnt.Highlight()
                                        colBlocksObjectId.Add(item)
                                    ElseIf DrawableDisplayState = DrawableState.HighlightObjectsWithSelectedPayItems Then

                                        For Each _payItem As ListViewItem In lvPayitems.SelectedItems

                                            ' Errors for a single pay item are ignored so the
                                            ' remaining selected items are still checked.
                                            Try

                                                _payName = _payItem.SubItems(0).Text

                                                If FDOTXDataCompare(item, _blockEntity, _payName, acTrans) Then
                                                    acEnt.Highlight()
                                                    colBlocksObjectId.Add(item)
                                                End If
                                            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                            Catch ex As System.Exception

                                            End Try

                                        Next

                                    End If
                                End If
                            End If
                        Next
                        If frmMain.ToolStripMenuItemSelectEntities.Checked Then
                            ' Convert ObjectIdCollection to ObjectId Array
                            Dim vArray(colBlocksObjectId.Count - 1) As ObjectId
                            colBlocksObjectId.CopyTo(vArray, 0)
                            ed.SetImpliedSelection(vArray)
                        End If

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Catch ex As System.Exception
                        Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Finally
                        acTrans.Commit()
                    End Try
                End Using
            End Using
            ' Redraws after the lock is released so the highlight changes appear on screen.
            Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True if the entity has ZalroRa XData and either PayItemName is empty or it equals
    ''' the pay item loaded from that XData. The match ignores case, so "abc" matches "ABC". Returns
    ''' False when there is no XData or an error is logged.
    ''' </summary>
    Private Function FDOTXDataCompare(id As ObjectId, ByRef isBlockEntity As Boolean, PayItemName As String, acTrans As Transaction) As Boolean
        Try

            Dim acEnt As Entity = acTrans.GetObject(id, OpenMode.ForRead)

            'This line determines if an object is loaded as a block entity
            If Not acEnt.BlockName.ToUpper.Contains("*MODEL_SPACE") Then isBlockEntity = True

            Using xDataFromAutoCAD As ResultBuffer = acEnt.GetXDataForApplication("ZalroRa")

            If xDataFromAutoCAD IsNot Nothing Then

                ' Check for xData
                Dim rbPoint As ResultBufferEnumerator

                ' Set possible ResultBuffer for first point
                rbPoint = xDataFromAutoCAD.GetEnumerator()

                ' Get all data from XData
                While rbPoint.MoveNext()
                    ' DXF group code 1001 holds the registered application name that opens an
                    ' XData block. The first such entry decides the result.
                    If rbPoint.Current.TypeCode = 1001 Then

                        ' If payitem all items, else compare
                        If PayItemName <> "" Then

                            ' PayItem stays Nothing when no pay item of the entity matches.
                            If String.Equals(New EntityAttributes(True).LoadAttributesFromXData(xDataFromAutoCAD, PayItemName).PayItem, PayItemName, StringComparison.OrdinalIgnoreCase) Then
                                Return True
                            Else
                                Return False
                            End If

                        Else
                            Return True
                        End If

                    End If

                End While
            End If
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

        Return False

    End Function

End Module
End Namespace
