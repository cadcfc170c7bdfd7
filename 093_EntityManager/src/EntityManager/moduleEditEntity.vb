' Reads the pay-item XData stored on a drawing object and passes it to the main form or the edit
' dialog. CopyEntityPayItems and EditEntity follow the same path. They reject a null id, which
' also closes any open edit form. They read the object's XData in an open-close transaction, then
' get its pay-item names from frmMain.RefreshProperties. From there one fills the selected-items
' list and the other opens or reloads the modeless edit dialog. getAdhocsFromGrid goes the other
' way and turns grid rows back into Adhoc values. Errors are logged rather than rethrown.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManager
Module moduleEditEntity

    Public Function CopyEntityPayItems(ByVal _objectId As ObjectId) As Boolean
        Try
            ' A null ObjectId means there is no object to work on, so any open edit form is closed
            ' and False is returned.
            If _objectId = Nothing Then
                If frmEditEntity IsNot Nothing Then frmEditEntity.Close()
                Return False
            End If

            Using acTrans As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim DataFromXData As ResultBuffer
                    ' XData here is the object's whole buffer, not filtered by application name,
                    ' and is Nothing when the object has none.
                    DataFromXData = acTrans.GetObject(_objectId, OpenMode.ForRead).XData

                    If DataFromXData Is Nothing Then
                        Call Beep()
                        ed_WriteMessage("No pay item data.")
                        ' Exit Try skips the rest of the work, but the Finally block still
                        ' commits, and the function still returns True.
                        Exit Try
                    End If

                    Dim payitems As Collection
                    payitems = frmMain.RefreshProperties(DataFromXData, True)

                    Dim skipped As Boolean = False
                    For Each payitem As String In payitems
                        ' Each pay item's attributes are parsed from the same shared XData buffer,
                        ' using the name as the selector.
                        Dim ea As EntityAttributes = New EntityAttributes(True).LoadAttributesFromXData(DataFromXData, payitem)
                        Dim item As New ListViewItem(ea.PayItem)
                        item.SubItems.Add(ea.Description)
                        item.Tag = ea

                        ' The list key is the pay item text joined to its description, so a
                        ' repeated pair is skipped. Joining without a separator means "AB"+"C" and
                        ' "A"+"BC" both give the key "ABC" and count as the same item.
                        If Not frmMain.ListViewSelectedPayitems.Items.ContainsKey(item.Text & item.SubItems(1).Text) Then
                            item.Name = item.Text & item.SubItems(1).Text
                            item.UseItemStyleForSubItems = False
                            item.BackColor = BackColorNormal
                            item.SubItems(1).BackColor = BackColorData
                            frmMain.ListViewSelectedPayitems.Items.Add(item)
                        Else
                            skipped = True
                        End If
                    Next
                    ' One duplicate is enough to show the "already selected" message, even when
                    ' other items were added.
                    If skipped = True Then
                        ed_WriteMessage("Some pay item(s) already selected.")
                    Else
                        ed_WriteMessage("Selected pay item(s) added to list.")
                    End If

                    frmMain.TabControl1.SelectedTab = frmMain.TabPageSelected
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Finally
                    ' Committing in Finally ends the read-only transaction on every path,
                    ' including Exit Try and caught exceptions.
                    acTrans.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

        ' True is returned for any non-null id, even when there was no XData or an error was
        ' logged.
        Return True
    End Function

    Public Function EditEntity(ByVal _objectId As ObjectId, Optional ByVal _payItem As String = "") As Boolean
        Try
            If _objectId = Nothing Then
                If frmEditEntity IsNot Nothing Then frmEditEntity.Close()
                Return False
            End If

            Using acTrans As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim DataFromXData As ResultBuffer
                    DataFromXData = acTrans.GetObject(_objectId, OpenMode.ForRead).XData

                    If DataFromXData Is Nothing Then
                        Call Beep()
                        ed_WriteMessage("No pay item data.")
                        Exit Try
                    End If

                    Dim collection As Collection
                    collection = frmMain.RefreshProperties(DataFromXData, True)
                    ' A blank or all-space pay item defaults to the first name. The VB Collection
                    ' is 1-based, so index 1 is that first name. With no names, the value stays
                    ' blank.
                    If Trim(_payItem) = "" Then
                        If collection.Count > 0 Then
                            _payItem = collection(1)
                        End If
                    End If

                    ' One dialog instance is reused while it is alive. A new one is built only if
                    ' none exists yet or the previous one was closed and disposed.
                    If (frmEditEntity Is Nothing OrElse frmEditEntity.IsDisposed()) Then
                        frmEditEntity = New formEditEntity(DataFromXData, _objectId, _payItem, collection)
                        ' The dialog is modeless, so the drawing stays usable while it is open.
                        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmEditEntity)
                    Else
                        frmEditEntity.LoadEntity(DataFromXData, _objectId, _payItem, collection)
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Finally
                    acTrans.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

        Return True
    End Function

    Public Function getAdhocsFromGrid(ByVal dg As DataGridView) As EntityAttributes.Adhoc()
        ' This function builds an array of adhocs from a DataGridView.  Each row with a name in the
        ' first cell is turned into an Adhoc and added to a temporary EntityAttributes object.
        Dim tempEA As New EntityAttributes(True)
        For Each row As DataGridViewRow In dg.Rows
            Try
                ' Rows whose first cell is empty or unset, such as the grid's new-row line, are
                ' skipped.
                If row.Cells(0).Value <> "" Then
                    ' Each Adhoc is built from a comma-joined string: the quoted name, the
                    ' column-1 text converted by String2Type, column 2 as it stands, and the
                    ' quoted column 3. A row that throws is logged and skipped, so the other rows
                    ' are still read.
                    tempEA.AddAdhocs(New EntityAttributes.Adhoc(Quote(CStr(row.Cells(0).Value)) & "," & EntityAttributes.Adhoc.String2Type(CStr(row.Cells(1).Value)) & "," & row.Cells(2).Value & "," & Quote(CStr(row.Cells(3).Value))))
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        Next

        ' The result is the Adhocs array collected on the temporary EntityAttributes object.
        Return tempEA.Adhocs
    End Function

End Module
End Namespace
