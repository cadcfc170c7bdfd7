' Reads the pay item XData stored on a drawing object and sends it to the user interface.
' CopyEntityPayItems adds the object's pay items to the selected pay item list on the main form.
' EditEntity opens or reloads the single modeless entity edit form. Both functions read the XData
' inside an open/close transaction and use frmMain.RefreshProperties to get the pay item names. A
' null id is the only case that returns False; missing XData or a logged exception still returns
' True. getAdhocsFromGrid converts the rows of a grid into Adhoc objects.
Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports EntityManagerCore.EntityAttributes

Namespace EntityManagerCore
Module moduleEditEntity

    Public Function CopyEntityPayItems(_objectId As ObjectId) As Boolean

        Try

            ' A null ObjectId is the only input that makes this function return False.
            If _objectId = Nothing Then
                Return False
            End If

            ' The transaction is only read from, and it is committed in the Finally block. Every
            ' path, including Exit Try and a caught exception, therefore ends it before the Using
            ' block disposes it.
            Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim ent As DBObject = tr.GetObject(_objectId, OpenMode.ForRead)
                    Dim data As ResultBuffer = ent.XData

                    If data Is Nothing Then
                        Beep()
                        ed_WriteMessage("No pay item data.")
                        ' Exit Try jumps to the Finally block, so the transaction is still
                        ' committed and the function returns True.
                        Exit Try
                    End If

                    ' The names in this Collection are looped over as strings, and each name is
                    ' used to load that pay item's attributes from the same XData buffer.
                    Dim PayItems As Collection = frmMain.RefreshProperties(data, True)
                    Dim IsPayitemAlreadySelected As Boolean = False

                    For Each PayItem As String In PayItems
                        Dim EA As EntityAttributes = New EntityAttributes(True).LoadAttributesFromXData(data, PayItem)

                        Dim lvi As ListViewItem = New ListViewItem(EA.PayItem)
                        lvi.SubItems.Add(EA.Description)
                        lvi.Tag = EA

                        ' The list key joins the pay item text and its description with no
                        ' separator, so "A1" and "Pipe" give the key "A1Pipe". A pair that is
                        ' already listed is skipped and only sets the flag.
                        If Not frmMain.ListViewSelectedPayitems.Items.ContainsKey(lvi.Text + lvi.SubItems(1).Text) Then
                            lvi.Name = lvi.Text + lvi.SubItems(1).Text
                            lvi.UseItemStyleForSubItems = False
                            lvi.BackColor = BackColorNormal
                            lvi.SubItems(1).BackColor = BackColorData
                            frmMain.ListViewSelectedPayitems.Items.Add(lvi)
                        Else
                            IsPayitemAlreadySelected = True
                        End If
                    Next

                    ' One skipped duplicate is enough to show this message, even when other pay
                    ' items were added in the same call.
                    If IsPayitemAlreadySelected Then
                        ed_WriteMessage("Some pay item(s) already selected.")
                    Else
                        ed_WriteMessage("Selected pay item(s) added to list.")
                    End If

                    frmMain.TabControl1.SelectedTab = frmMain.TabPageSelected

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Finally
                    tr.Commit()

                End Try

            End Using


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        ' True is also returned after a logged exception, so callers cannot use the result to
        ' detect failure.
        Return True
    End Function


    Public Function EditEntity(_objectId As ObjectId, Optional _payItem As String = "") As Boolean

        Try

            ' A null id also closes any open edit form, so it cannot keep showing an object that
            ' is no longer chosen.
            If _objectId = Nothing Then
                If frmEditEntity IsNot Nothing AndAlso Not frmEditEntity.IsDisposed Then frmEditEntity.Close()
                Return False
            End If

            Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim ent As DBObject = tr.GetObject(_objectId, OpenMode.ForRead)
                    Dim data As ResultBuffer = ent.XData

                    If data Is Nothing Then
                        Beep()
                        ed_WriteMessage("No pay item data.")
                        Exit Try
                    End If

                    Dim PayItems As Collection = frmMain.RefreshProperties(data, True)

                    ' A blank or all-space name defaults to the first entry of the 1-based
                    ' Collection. If there are no pay items, the name stays blank.
                    If Trim(_payItem) = "" Then
                        If PayItems.Count > 0 Then
                            _payItem = PayItems.Item(1)
                        End If
                    End If

                    ' Only one edit form is kept. A new form is created only when there is none or
                    ' the old one was disposed; otherwise the open form is reloaded in place.
                    If frmEditEntity Is Nothing OrElse frmEditEntity.IsDisposed Then
                        frmEditEntity = New formEditEntity(data, _objectId, _payItem, PayItems)
                        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmEditEntity)
                        ' The constructor has already received the data, so Exit Try skips the
                        ' LoadEntity call below.
                        Exit Try
                    End If

                    frmEditEntity.LoadEntity(data, _objectId, _payItem, PayItems)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Finally
                    tr.Commit()

                End Try

            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Each row whose first cell is not empty becomes one comma-joined text: cell 0 quoted, the
    ''' type that String2Type gives for cell 1, cell 2 unchanged, and cell 3 quoted. A row that
    ''' throws is logged and skipped, so the remaining rows are still read.
    ''' </summary>
    Public Function getAdhocsFromGrid(dg As System.Windows.Forms.DataGridView) As Adhoc()
        Dim ea As New EntityAttributes(True)
        For Each drr As System.Windows.Forms.DataGridViewRow In dg.Rows
            Try
                If drr.Cells(0).Value <> "" Then
                    ea.AddAdhocs(New Adhoc(Quote(drr.Cells(0).Value) & "," & Adhoc.String2Type(drr.Cells(1).Value) & "," & drr.Cells(2).Value & "," & Quote(drr.Cells(3).Value)))
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        Next

        ' All rows are added to the same EntityAttributes instance, and its Adhocs array is the
        ' result.
        Return ea.Adhocs
    End Function

End Module
End Namespace
