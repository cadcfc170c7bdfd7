' Lets the user view, edit, reorder, import and export the favorites list in a grid. On load the
' grid is filled from the shared slFavorites list. A small context menu copies, pastes, inserts
' and deletes rows. SynchronizeFavorites turns the grid back into a new slFavorites list, and can
' also refill Favorites.Instance for export. OK must synchronize before frmMain.UploadFavorites is
' called, because that call works from the rebuilt list; import only refills the grid, so nothing
' changes until OK.
Imports System.ComponentModel
Imports System.Reflection
Imports Autodesk.AutoCAD.Runtime


Namespace EntityManager
Public Class formFavorites
    ''' <summary>
    ''' Rows taken by the last Copy command, replaced on every Copy; while it is empty the Paste
    ''' item is disabled when the menu opens.
    ''' </summary>
    Private CopyRows As New List(Of DataGridViewRow)

    Private Sub formOrganizeFavorites_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        LoadFavoritesToGridView()
        Me.DataGridView1.AutoResizeColumns()
        Me.DataGridView1.AutoGenerateColumns = True
        ' With adding allowed, the grid keeps an empty new row at the bottom; its Path is Nothing,
        ' so SynchronizeFavorites skips it.
        Me.DataGridView1.AllowUserToAddRows = True
        Me.DataGridView1.AllowUserToDeleteRows = True

    End Sub

    ''' <summary>
    ''' Builds one grid row from each slFavorites entry, in the list's sorted order; any exception
    ''' is logged and leaves the rows added so far in place.
    ''' </summary>
    Private Sub LoadFavoritesToGridView()
        Try
            Dim g = DataGridView1
            g.Rows.Clear()
            For Each fvl As DictionaryEntry In slFavorites
                g.Rows.Add(New Favorite(fvl).Row)
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        Catch ex As System.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        End Try
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

        Try
            ' Synchronizing first matters: slFavorites is replaced here, before the upload.
            Call SynchronizeFavorites()

            frmMain.UploadFavorites()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
            Me.Status.Text = "Saving failed due to " & ex.Message
            Exit Sub
        Catch ex As System.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
            Me.Status.Text = "Saving failed due to " & ex.Message
            Exit Sub
        End Try

        ' The form closes only when saving succeeded. A failure is shown in the status bar and logged.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds slFavorites from the grid, with cells 0 to 4 as Path, Description, Image, Layer and
    ''' Block; with Exporting set it also fills the cleared Favorites.Instance for Favorites.Write.
    ''' </summary>
    Private Sub SynchronizeFavorites(Optional ByVal Exporting As Boolean = False)
        Try

            Dim slNew As New SortedList

            ' Favorites is cleared on every call, not only when exporting.
            Favorites.Clear()
            For Each GridRow As DataGridViewRow In DataGridView1.Rows
                Try


                    Dim fvl As New Favorite
                    fvl.Path = CType(GridRow.Cells(0).Value, String)
                    fvl.Description = CType(GridRow.Cells(1).Value, String)
                    ' An empty icon cell converts to 0 rather than throwing, because a VB
                    ' conversion of Nothing to Integer yields zero.
                    fvl.Image = CType(GridRow.Cells(2).Value, Integer)
                    fvl.Layer = CType(GridRow.Cells(3).Value, String)
                    fvl.Block = CType(GridRow.Cells(4).Value, String)
                    ' Rows with no Path are dropped, and a row whose Key already appeared is
                    ' ignored, so the first of any duplicates wins.
                    If Not fvl.Path Is Nothing Then
                        If Not slNew.Contains(fvl.Key) Then
                            slNew.Add(fvl.Key, fvl)
                            If Exporting Then
                                Favorites.Instance.Add(fvl)
                            End If
                        End If
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' A bad row is only logged and skipped; the remaining rows are still taken.
                    Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
                Catch ex As System.Exception
                    Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
                End Try
            Next
            ' This line is reached only if the loop finishes, so an outer exception leaves the old
            ' slFavorites list in place.
            slFavorites = slNew
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        Catch ex As System.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Replaces every grid row with the rows of Favorites.Instance; it has no handler of its own,
    ''' so its exceptions reach the Import handler.
    ''' </summary>
    Private Sub ImportFavorites()
        Dim g = DataGridView1
        g.Rows.Clear()
        For Each fvl As Favorite In Favorites.Instance
            g.Rows.Add(fvl.Row)
        Next
    End Sub

    Private Sub ContextMenuStripFavoritesEdit_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripFavoritesEdit.Opening
        ' The menu opens only over a selection; the Paste state is still set even when opening is
        ' cancelled.
        If DataGridView1.SelectedRows.Count = 0 Then
            e.Cancel = True
        End If
        If CopyRows.Count = 0 Then
            Me.ToolStripMenuItemPaste.Enabled = False
        Else
            Me.ToolStripMenuItemPaste.Enabled = True
        End If
    End Sub

    Private Sub ToolStripMenuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemDelete.Click

        Try
            For Each Row As DataGridViewRow In DataGridView1.SelectedRows
                DataGridView1.Rows.Remove(Row)
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        Catch ex As System.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        End Try
    End Sub

    Private Sub InsertToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemInsert.Click
        Try
            Dim g = DataGridView1
            ' InsertCopies adds as many copies of the first selected row as there are selected
            ' rows, right at that row's position, so the copies land above it.
            Dim index As Integer = CType(New Selected(g.SelectedRows.SyncRoot).First.Index, Integer)
            g.Rows.InsertCopies(index, index, g.SelectedRows.Count)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        Catch ex As System.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        End Try
    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemCopy.Click
        Try
            Dim g = DataGridView1
            CopyRows.Clear()

            ' The selection is kept in CopyRows and then cleared, so the user must pick a target
            ' row before Paste.
            For Each Row In New Selected(CType(g.SelectedRows, System.Object)).Items
                CopyRows.Add(Row.value)
            Next

            For Each Row As DataGridViewRow In g.SelectedRows
                Row.Selected = False
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        Catch ex As System.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        End Try
    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemPaste.Click
        Try
            Dim g = DataGridView1
            Dim pasteRowIndex As Integer

            ' Paste works on a single target row, and the selection must hold only that row.
            If g.SelectedRows.Count > 1 Then
                MsgBox("This command cannot be performed with multiple selections." & vbLf & vbLf & "Select a single row and click the command again.", MsgBoxStyle.Exclamation, AppTitle)
                Exit Sub
            End If

            For Each row As DataGridViewRow In CopyRows
                ' The Path, Description, Icon, Layer and Block cells are carried over. A copied
                ' Path, Description or Icon cell with no value throws here, and the paste stops
                ' with only the log entry.
                Dim cell() As String = {row.Cells(0).Value.ToString _
                    , row.Cells(1).Value.ToString _
                     , row.Cells(2).Value.ToString _
                     , CStr(row.Cells(3).Value) _
                     , CStr(row.Cells(4).Value)
                     }
                ' Each insert lands at the current index of the selected row, pushing that row
                ' down, so the copies keep their copied order above the target.
                g.Rows.Insert(g.SelectedRows(0).Index, cell)
            Next
            ' Example: target row 5 with two copied rows; the copies go to 5 and 6 and the target
            ' moves to 7.
            pasteRowIndex = g.SelectedRows(0).Index
            For Each row As DataGridViewRow In CopyRows
                Try
                    ' Removing at the same index twice deletes rows 7 and 8, the old rows 5 and 6,
                    ' so the paste overwrites as many rows as it adds; a removal that fails, such
                    ' as on the new-row placeholder, is ignored.
                    DataGridView1.Rows.Remove(g.Rows(pasteRowIndex))
                Catch
                End Try
            Next
            g.SelectedRows.Item(0).Selected = False
            ' The pasted rows are selected from the current row's index minus the number of copied
            ' rows onward.
            pasteRowIndex = g.CurrentRow.Index - CopyRows.Count
            For Each row As DataGridViewRow In CopyRows
                g.Rows.Item(pasteRowIndex).Selected = True
                pasteRowIndex = pasteRowIndex + 1
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        Catch ex As System.Exception
            Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
        End Try
    End Sub

    Private Sub DataGridView1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Because this handler exists, the grid does not show its default error dialog for cell
        ' values it cannot convert.
        e.Cancel = False
    End Sub

    Private Sub ExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToolStripMenuItem.Click
        Dim s = SaveFileDialog1

        ' Synchronizing runs before the dialog, so slFavorites is replaced even if the user then
        ' cancels the save.
        SynchronizeFavorites(True)
        If s.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Favorites.Write reports success as a Boolean, which decides the status text.
            If Favorites.Write(s.FileName) Then
                Me.Status.Text = "Favorites Exported successfully to " & s.FileName
            Else
                Me.Status.Text = "Export failed "
            End If
        End If
    End Sub

    Private Sub ImportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportToolStripMenuItem.Click
        Dim o = OpenFileDialog1

        If o.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Favorites.Read(o.FileName)
            ' A Nothing Instance after Read means the file could not be loaded, and the grid is
            ' left as it was.
            If Not Favorites.Instance Is Nothing Then
                Try
                    ImportFavorites()
                    Me.Status.Text = "Favorites Imported successfully from " & o.FileName
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Me.Status.Text = "Import failed due to " & ex.Message
                    Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
                Catch ex As System.Exception
                    Me.Status.Text = "Import failed due to " & ex.Message
                    Main.Log.Error(String.Concat("Exception in: ", MethodInfo.GetCurrentMethod.Name, " Reason: ", ex.Message))
                End Try
            Else
                Me.Status.Text = "Import failed to deserealize"
            End If
        End If
    End Sub

End Class
End Namespace
