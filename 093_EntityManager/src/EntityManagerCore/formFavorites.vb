' Provides a Windows Forms editor for the favorites list. On load the grid is filled from
' slFavorites, and the user edits rows directly or through a context menu with delete, insert,
' copy and paste. OK writes the grid back into slFavorites and then calls frmMain.UploadFavorites.
' Export first rebuilds slFavorites and Favorites.Instance from the grid, while import replaces
' the grid rows with Favorites.Instance after Favorites.Read. CopyRows is the only state shared
' between menu handlers, linking Copy to Paste, and the grid's five columns hold path,
' description, image, layer and block in that order.
Namespace EntityManagerCore
Public Class formFavorites
    ''' <summary>
    ''' Holds the rows captured by the last Copy. Paste reads their cells each time it runs, so one
    ''' copy can be pasted repeatedly, and an empty list disables Paste in the context menu.
    ''' </summary>
    Dim CopyRows As New List(Of DataGridViewRow)
    'handles all CRUD operations for the Favorite index
    Private Sub formOrganizeFavorites_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Rows are loaded before AutoResizeColumns runs, so the columns are sized to the loaded
        ' favorites rather than to an empty grid.
        LoadFavoritesToGridView()
        DataGridView1.AutoResizeColumns()
        DataGridView1.AutoGenerateColumns = True
        DataGridView1.AllowUserToAddRows = True
        DataGridView1.AllowUserToDeleteRows = True
    End Sub

    Private Sub LoadFavoritesToGridView()
        Try
            With DataGridView1
                ' Clearing first makes a reload replace the grid rows instead of appending to
                ' them. Each DictionaryEntry of slFavorites is passed to a new Favorite, whose Row
                ' supplies the cells for one grid row.
                .Rows.Clear()
                For Each f As DictionaryEntry In slFavorites
                    .Rows.Add(New Favorite(f).Row)
                Next
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ButtonOK_Click(sender As System.Object, e As System.EventArgs) Handles ButtonOK.Click
        Try
            ' SynchronizeFavorites logs its own errors and does not rethrow, so the message box
            ' below is reached only by failures in UploadFavorites or Close.
            SynchronizeFavorites()
            'Move local settings to Favorites
            frmMain.UploadFavorites()
            Me.Close()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            MsgBox("Favorites could not be saved: " & ex.Message, vbExclamation, AppTitle)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            MsgBox("Favorites could not be saved: " & ex.Message, vbExclamation, AppTitle)
        End Try
        ' Stays open when saving failed, so the edits are kept.
    End Sub

    Private Sub SynchronizeFavorites(Optional Exporting As Boolean = False)
        Try
            ' Builds a fresh list instead of editing slFavorites in place. The old list stays in
            ' effect until the assignment after the loop, so a failure before that leaves it
            ' unchanged.
            Dim slf As New SortedList
            Dim f As Favorite
            ' Favorites is cleared on every call, but rows are added to Favorites.Instance only
            ' when Exporting is True.
            Favorites.Clear()
            For Each r As DataGridViewRow In DataGridView1.Rows
                ' A per-row Try means a row that fails to convert is logged and skipped, while the
                ' remaining rows are still kept.
                Try
                    f = New Favorite
                    f.Path = r.Cells(0).Value
                    f.Description = r.Cells(1).Value
                    f.Image = r.Cells(2).Value
                    f.Layer = r.Cells(3).Value
                    f.Block = r.Cells(4).Value
                    ' Rows whose path cell holds Nothing are skipped, and a row whose Key was
                    ' already seen is dropped, so the first duplicate wins. For example, two rows
                    ' sharing a Key at indexes 2 and 5 keep only row 2.
                    If Not f.Path Is Nothing Then
                        If Not slf.Contains(f.Key) Then
                            slf.Add(f.Key, f)
                            If Exporting Then
                                Favorites.Instance.Add(f)
                            End If
                        End If
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
            Next
            ' SortedList orders its entries by key, so the next load shows rows sorted by Key
            ' rather than in the order the user left them.
            slFavorites = slf
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ImportFavorites()
        With DataGridView1
            ' Replaces the whole grid, discarding unsaved edits. slFavorites is not touched until
            ' OK or Export synchronizes.
            .Rows.Clear()
            For Each f As Favorite In Favorites.Instance
                .Rows.Add(f.Row)
            Next
        End With
    End Sub
    Private Sub ContextMenuStripFavoritesEdit_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripFavoritesEdit.Opening
        ' Paste uses the first selected row as its anchor, so the menu opens only with a row
        ' selected, and Paste stays disabled until something has been copied.
        If DataGridView1.SelectedRows.Count = 0 Then e.Cancel = True
        If CopyRows.Count = 0 Then
            ToolStripMenuItemPaste.Enabled = False
        Else
            ToolStripMenuItemPaste.Enabled = True
        End If
    End Sub

    Private Sub ToolStripMenuItemDelete_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItemDelete.Click
        Try
            ' Deleted rows leave only the grid; slFavorites changes when OK or Export
            ' synchronizes.
            For Each dr As DataGridViewRow In DataGridView1.SelectedRows
                DataGridView1.Rows.Remove(dr)
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub InsertToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItemInsert.Click
        Try
            With DataGridView1
                ' InsertCopies duplicates row i once per selected row and places the copies at i,
                ' pushing the original below them. With 3 rows selected and i = 4, rows 4 to 6
                ' become copies and the original moves to 7.
                Dim i As Integer = New Selected(.SelectedRows.SyncRoot).First.Index
                .Rows.InsertCopies(i, i, .SelectedRows.Count)
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItemCopy.Click
        Try
            With DataGridView1
                ' A new copy replaces the earlier one rather than adding to it.
                CopyRows.Clear()
                Dim sel As New Selected(.SelectedRows)
                For Each Item In sel.Items
                    CopyRows.Add(Item.value)
                Next
                'Clear selection
                For Each Row As DataGridViewRow In .SelectedRows
                    Row.Selected = False
                Next
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItemPaste.Click
        Try
            With DataGridView1
                ' Only a single anchor row is accepted; an empty selection does not get here
                ' because the menu will not open without one.
                If .SelectedRows.Count > 1 Then
                    Dim msg As String = "This command cannot be performed with multiple selections." & vbLf &
                        vbLf _
                        & "Select a single row and click the command again."
                    MsgBox(msg, vbExclamation, AppTitle)
                    Exit Sub
                End If

                For Each r As DataGridViewRow In CopyRows
                    Dim r1() As String = New String() {Convert.ToString(r.Cells(0).Value),
                                                   Convert.ToString(r.Cells(1).Value),
                                                   Convert.ToString(r.Cells(2).Value),
                                                   Convert.ToString(r.Cells(3).Value),
                                                   Convert.ToString(r.Cells(4).Value)}
                    ' Inserting at the anchor's current index pushes the anchor down each time, so
                    ' the copied rows keep their order. All five cells are carried; an empty cell is
                    ' pasted as an empty string.
                    .Rows.Insert(.SelectedRows(0).Index, r1)
                Next
                ' After the inserts, the anchor sits just below the pasted block. With the anchor
                ' at 5 and two copied rows, the copies land at 5 and 6 and the anchor moves to 7.
                ' Removing .Rows(i) once per copied row deletes the anchor and the rows after it,
                ' so the paste overwrites as many rows as were copied. A removal that throws is
                ' ignored.
                Dim i As Integer = .SelectedRows(0).Index
                For Each DGVR As DataGridViewRow In CopyRows
                    Try
                        DataGridView1.Rows.Remove(.Rows(i))
                    Catch
                    End Try
                Next
                .SelectedRows(0).Selected = False
                ' Selects CopyRows.Count rows ending just above the current row. With the current
                ' row at 7 and two copied rows, rows 5 and 6 are selected.
                i = .CurrentRow.Index - CopyRows.Count
                For Each DGVR As DataGridViewRow In CopyRows
                    .Rows(i).Selected = True
                    i += 1
                Next
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Handling DataError keeps the grid from showing its default error dialog when a cell
        ' value cannot be parsed or formatted.
        e.Cancel = False
    End Sub

    Private Sub ExportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportToolStripMenuItem.Click
        With SaveFileDialog1
            'Synchronize & Update the Favorites class
            SynchronizeFavorites(Exporting:=True)
            If .ShowDialog() = DialogResult.OK Then
                ' Favorites.Write reports success as a Boolean, which is shown only in the status
                ' bar.
                If Favorites.Write(.FileName) Then
                    Status.Text = "Favorites Exported successfully to " & .FileName
                Else
                    Status.Text = "Export failed "
                End If
            End If
        End With
    End Sub

    Private Sub ImportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportToolStripMenuItem.Click
        With OpenFileDialog1
            If .ShowDialog() = DialogResult.OK Then
                Favorites.Read(.FileName)
                ' If Favorites.Instance is still Nothing after Read, the file is treated as one
                ' that could not be read.
                If Not Favorites.Instance Is Nothing Then
                    Try
                        ' Import only refills the grid; the imported favorites reach slFavorites
                        ' when OK or Export synchronizes them.
                        ImportFavorites()
                        Status.Text = "Favorites Imported successfully from " & .FileName
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Status.Text = "Import failed due to " & ex.Message
                        Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Catch ex As System.Exception
                        Status.Text = "Import failed due to " & ex.Message
                        Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    End Try
                Else
                    Status.Text = "Import failed to deserealize"
                End If

            End If
        End With
    End Sub
End Class
End Namespace
