' Marks model-space entities by highlighting them according to whether they carry "ZalroRa" XData
' and, in one mode, whether that XData names a pay item selected in lvPayitems. HighLightOnly
' walks model space in one open-close transaction, first unhighlighting each entity and then
' re-highlighting the ones that match the current DrawableDisplayState. For the selected-pay-item
' mode it calls FDOTXDataCompare once per selected list item, passing its own transaction. The
' matching ids are gathered so they can also become the editor's implied selection when the menu
' option is checked.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.Reflection
Imports PELTELIN.CADD.StandardLibrary

Namespace EntityManagerCore
Module moduleHighlight

    ''' <summary>
    ''' Errors inside the transaction are logged by the inner handlers, and the commit still runs,
    ''' so the highlight changes already made are kept. The outer handlers log failures in locking
    ''' or in starting the transaction.
    ''' </summary>
    Public Sub HighLightOnly()
        Dim ecol As New ObjectIdCollection
        Dim PayItemName As String = ""
        Dim BlockEntity As Boolean = False
        Try
            Using doc.LockDocument
                doc.TransactionManager.FlushGraphics()
                Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                    Try
                        ' Empties the implied selection before the scan, so the selection set
                        ' afterwards holds only what this pass highlights.
                        If frmMain.ToolStripMenuItemSelectEntities.Checked Then
                            ed.SetImpliedSelection(New ObjectId() {})
                        End If
                        Dim acBlkTbl As BlockTable
                        acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                        Dim acBlkTblRec As BlockTableRecord
                        acBlkTblRec = tr.GetObject(
                            acBlkTbl(BlockTableRecord.ModelSpace),
                            OpenMode.ForRead
                        )
                        For Each objectId As ObjectId In acBlkTblRec
                            Dim obj As DBObject
                            obj = tr.GetObject(objectId, OpenMode.ForRead)
                            Dim ent As Entity
                            ' Opened for write and with erased objects allowed, so Unhighlight and
                            ' Highlight can act on every id the model-space record returns.
                            ent = tr.GetObject(objectId, OpenMode.ForWrite, False, True)
                            If IsDBNull(ent) Then GoTo NextEnt
                            ' Every entity is unhighlighted first, so only the matches from this
                            ' pass stay highlighted.
                            ent.Unhighlight()
                            Dim acXDRB1 As ResultBuffer
                            acXDRB1 = ent.GetXDataForApplication("ZalroRa")
                            ' The buffer is only tested for presence here and is disposed at once.
                            ' The reference stays non-Nothing after Dispose, so the branch below
                            ' still sees that the XData exists.
                            If acXDRB1 IsNot Nothing Then acXDRB1.Dispose()
                            If acXDRB1 Is Nothing Then
                                If DrawableDisplayState = DrawableState.HightlightObjectsWithoutPayItems Then
                                    ent.Highlight()
                                    ecol.Add(objectId)
                                    GoTo NextEnt
                                End If

                            Else
                                If DrawableDisplayState = DrawableState.HightlightObjectsWithPayItems Then
                                    ent.Highlight()
                                    ecol.Add(objectId)
                                    GoTo NextEnt
                                End If

                                ' An entity is tested against each selected list item in turn,
                                ' using the text of the first sub-item as the pay item name.
                                ' Errors for one item are swallowed so the remaining items are
                                ' still checked.
                                If DrawableDisplayState = DrawableState.HighlightObjectsWithSelectedPayItems Then
                                    ''Check XDATA for a Pay Item by Name
                                    For Each SelectedItem As ListViewItem In lvPayitems.SelectedItems
                                        Try
                                            PayItemName = SelectedItem.SubItems(0).Text
                                            If FDOTXDataCompare(objectId, BlockEntity, PayItemName, tr) Then
                                                ent.Highlight()
                                                ecol.Add(objectId)
                                            End If
                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                        Catch ex2 As System.Exception
                                        End Try
                                    Next

                                End If
                            End If
NextEnt:
                        Next
                        If frmMain.ToolStripMenuItemSelectEntities.Checked Then
                            ' The upper bound is Count - 1, so three ids give an array of three.
                            ' No matches give a bound of -1, an empty array, which clears the
                            ' implied selection.
                            Dim selids(ecol.Count - 1) As ObjectId
                            ecol.CopyTo(selids, 0)
                            ed.SetImpliedSelection(selids)
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " & MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Catch ex2 As System.Exception
                        Main.Log.Error("Exception in: " & MethodInfo.GetCurrentMethod.Name & " Reason: " & ex2.Message)
                    Finally
                        tr.Commit()
                    End Try

                End Using
            End Using
            ' Redraws after the transaction has ended so the new highlight state appears on
            ' screen.
            Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex2 As System.Exception
            Main.Log.Error("Exception in: " & MethodInfo.GetCurrentMethod.Name & " Reason: " & ex2.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the entity's "ZalroRa" XData matches the pay item name. It returns False
    ''' when there is no XData, no 1001 entry, a mismatch, or an exception, which is only logged.
    ''' isBlockEntity is only ever set to True and never cleared, so once set it stays True for the
    ''' caller's variable.
    ''' </summary>
    Private Function FDOTXDataCompare(id As ObjectId, ByRef isBlockEntity As Boolean, ByVal PayItemName As String, acTrans As Transaction) As Boolean
        Try
            Dim ent As Entity
            ent = acTrans.GetObject(id, OpenMode.ForRead)
            If Not ent.BlockName.ToUpper.Contains("*MODEL_SPACE") Then
                isBlockEntity = True
            End If

            Using acXDRB1 As ResultBuffer = ent.GetXDataForApplication("ZalroRa")
            If Not acXDRB1 Is Nothing Then
                Dim acXDRBE As ResultBufferEnumerator
                acXDRBE = acXDRB1.GetEnumerator

                While acXDRBE.MoveNext
                    Dim xdE As TypedValue
                    xdE = acXDRBE.Current

                    ' 1001 is the XData group code for a registered application name, and the
                    ' first such entry decides the result. An empty PayItemName counts as a match.
                    ' Otherwise the attributes are loaded from the whole buffer and the pay item
                    ' they report is compared with the name, ignoring case.
                    If xdE.TypeCode = 1001 Then
                        If PayItemName <> "" Then
                            Dim CurrentEntityAttributes As EntityAttributes = New EntityAttributes(True).LoadAttributesFromXData(acXDRB1, PayItemName)
                            ' PayItem stays Nothing when no pay item of the entity matches.
                            If String.Equals(CurrentEntityAttributes.PayItem, PayItemName, StringComparison.OrdinalIgnoreCase) Then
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
            Main.Log.Error("Exception in: " & MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex2 As System.Exception
            Main.Log.Error("Exception in: " & MethodInfo.GetCurrentMethod.Name & " Reason: " & ex2.Message)
        End Try
        Return False

    End Function

End Module
End Namespace
