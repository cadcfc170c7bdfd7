' Persists and restores the palette's favorites, selected pay items, version stamps and splitter
' layout through the VB registry settings under AppName, and keeps the pay item tree and the two
' pay item list views pointing at the same item. Favorites are loaded into slFavorites from the
' registry and then from the database root (ReadFavorites). They are shown in the Favorites
' drop-down (UploadFavorites) and written back either to the registry (StoreFavorites, via
' SaveSettings) or to the database (SaveProjectFavorites). Selecting in a list view selects the
' matching tree node while ListViewProcessing is True, which stops the tree's AfterSelect handler
' from scrolling the list back. Option Compare Text makes the = and <> string comparisons in this
' file case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits UserControl

    ''' <summary>
    ''' Rebuilds the favorites section of the drop-down from slFavorites, leaving the items above
    ''' the separator named ToolStripSeparatorBeginFavorites in place. If that separator is absent,
    ''' the removal loop empties the whole drop-down.
    ''' </summary>
    Public Sub UploadFavorites()
        Dim indx As Integer = 0
        Dim path As String = ""
        Dim desc As String = ""
        Try
            ' Walks from the last item down so that RemoveAt never shifts an index that is still
            ' to be visited, and stops at the separator.
            For indx = FavoritesToolStripDropDownButton.DropDownItems.Count - 1 To 0 Step -1
                If FavoritesToolStripDropDownButton.DropDownItems.Item(indx).Name = "ToolStripSeparatorBeginFavorites" Then
                    Exit For
                End If
                FavoritesToolStripDropDownButton.DropDownItems.RemoveAt(indx)
            Next

            For Each keyvalue As DictionaryEntry In slFavorites
                Dim sldItem As Favorite = keyvalue.Value
                path = StripSlash(sldItem.Path)
                ' InStrRev gives a 1-based position, and Substring takes a 0-based start, so the
                ' backslash itself is skipped. For example, "A\B\C" has its last backslash at
                ' position 4, and Substring(4) gives "C". A path with no backslash is used whole.
                indx = InStrRev(path, "\")
                If indx > 0 Then
                    desc = path.Substring(indx)
                Else
                    desc = path
                End If

                ' The label is the last path segment, a space, and the description, such as "C
                ' Stop sign".
                Dim tsbItem As ToolStripItem = FavoritesToolStripDropDownButton.DropDownItems.Add(desc & " " & sldItem.Description)
                tsbItem.Image = ImageListEntity.Images(sldItem.Image)
                ' The Favorite object itself travels with the menu item in its Tag.
                tsbItem.Tag = sldItem
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills slFavorites from numbered registry entries (Path1, Icon1, Description1, Layer1,
    ''' Block1, then Path2, and so on) and then from the database root's Favorites. Entries are
    ''' deduplicated by Key, and registry entries are added first, so on a clash the registry copy
    ''' is the one kept.
    ''' </summary>
    Private Sub ReadFavorites()
        Dim i As Integer = 1
        Dim favoriteItem As Favorite

        Try
            Do
                ' Each missing value falls back to its default, so an index that was never written
                ' yields a Favorite with an empty Path and Icon "0".
                favoriteItem = New Favorite With {
                    .Path = GetSetting(AppName, "TreeView\Favorites", "Path" & i.ToString, ""),
                    .Image = GetSetting(AppName, "TreeView\Favorites", "Icon" & i.ToString, "0"),
                    .Description = GetSetting(AppName, "TreeView\Favorites", "Description" & i.ToString, ""),
                    .Layer = GetSetting(AppName, "TreeView\Favorites", "Layer" & i.ToString, ""),
                    .Block = GetSetting(AppName, "TreeView\Favorites", "Block" & i.ToString, "")
                }
                ' The index advances before the loop test so that the next pass reads the next
                ' numbered group.
                i += 1
                If favoriteItem.Path.Trim IsNot "" Then
                    If Not slFavorites.Contains(favoriteItem.Key) Then
                        slFavorites.Add(favoriteItem.Key, favoriteItem)
                    End If
                End If
            Loop While favoriteItem.Path.Trim IsNot ""

            Log.Info("Favorites list read from Registry successfully.")

            'Get favorites from pay item database
            If EntityManagerDatabase.Root IsNot Nothing AndAlso EntityManagerDatabase.Root.Favorites IsNot Nothing AndAlso EntityManagerDatabase.Root.Favorites.Items IsNot Nothing Then
                ' favoriteItem is reused here as the loop variable for the database favorites.
                For Each favoriteItem In EntityManagerDatabase.Root.Favorites
                    If Not slFavorites.Contains(favoriteItem.Key) Then
                        slFavorites.Add(favoriteItem.Key, favoriteItem)
                    End If
                Next

                Log.Info("Favorites list read from pay items database successfully.")
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the contents of the shared Favorites collection with one Favorite built from each
    ''' slFavorites entry, then hands that instance to the database root. When Root is Nothing,
    ''' neither the collection nor the database is touched.
    ''' </summary>
    Public Sub SaveProjectFavorites()
        Try
            If EntityManagerDatabase.Root IsNot Nothing Then

                PELTELIN.CADD.Standards.Favorites.Clear()

                For Each keyvalue In slFavorites
                    Dim sldItem As DictionaryEntry = keyvalue
                    PELTELIN.CADD.Standards.Favorites.Instance.Add(New Favorite(sldItem))
                Next

                EntityManagerDatabase.Root.Favorites = PELTELIN.CADD.Standards.Favorites.Instance

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes all session state in a fixed order: favorites, the selected list, the version, the
    ''' config and database file dates, the custom database path, then the current tree path.
    ''' StoreFavorites and StoreSelected catch their own errors. The two file date helpers do not,
    ''' so an exception in either one skips every later write and is logged here.
    ''' </summary>
    Public Sub SaveSettings()
        Try

            StoreFavorites()
            StoreSelected()

            Dim p As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart

            SaveSetting(AppName, "Version", "LastSession", p)

            SetConfigFileModifyDate()
            SetDefaultDatabaseFileAttributes()

            ' Proj.CustomDatabasePath is stored as given, under Database\Custom.
            SaveSetting(AppName, "Database", "Custom", Proj.CustomDatabasePath)

            SaveSetting(AppName, "TreeView\CurrentPath", "Path", CurrentPath.Path)
            SaveSetting(AppName, "TreeView\CurrentPath", "Icon", CurrentPath.Image)
            SaveSetting(AppName, "TreeView\CurrentPath", "Description", CurrentPath.Description)
            SaveSetting(AppName, "TreeView\CurrentPath", "Layer", CurrentPath.Layer)
            SaveSetting(AppName, "TreeView\CurrentPath", "Block", CurrentPath.Block)

            Log.Info("Settings saved to Registry.")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Records the last write time of the AppName.dll.config file that sits beside the assembly. If
    ''' that file does not exist, nothing is written and any earlier ModifyDate value stays.
    ''' </summary>
    Private Sub SetConfigFileModifyDate()
        Dim appFile As New FileInfo(IO.Path.Combine(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), AppName & ".dll.config"))
        If appFile.Exists() Then
            ' LastWriteTime is a Date, and here it is converted to text implicitly before it is
            ' stored.
            Dim appFileModDt As String = appFile.LastWriteTime
            SaveSetting(AppName, "Version", "ModifyDate", appFileModDt)
        End If
    End Sub

    ''' <summary>
    ''' Records the last write time of the database file in use: the override path from My.Settings
    ''' when it resolves to a non-empty path, otherwise PELTELINDatabaseFile. A missing file leaves
    ''' the stored ModifyDateDB value unchanged.
    ''' </summary>
    Public Sub SetDefaultDatabaseFileAttributes()
        Dim dbFile As FileInfo
        Dim dbFileModDt As String

        If GetSettingVariablePath(My.Settings.OverrideDatabaseFile) <> "" Then
            dbFile = New FileInfo(GetSettingVariablePath(My.Settings.OverrideDatabaseFile))
        Else
            dbFile = New FileInfo(PELTELINDatabaseFile)
        End If
        If dbFile.Exists() Then
            dbFileModDt = dbFile.LastWriteTime
            SaveSetting(AppName, "Version", "ModifyDateDB", dbFileModDt)
        End If
    End Sub

    ''' <summary>
    ''' Rewrites Listview\Selected as one numbered group per row of ListViewSelectedPayitems,
    ''' starting at 1. The section is cleared first, so a shorter list leaves no stale
    ''' higher-numbered groups behind.
    ''' </summary>
    Private Sub StoreSelected()
        Try
            Dim lNow As String = Now.ToUniversalTime
            ' A fresh timestamp serves as the default, so a returned value that differs from it
            ' means Icon1 exists. DeleteSetting raises an error for a section that is absent, and
            ' any such error is logged here without stopping the rewrite below.
            If GetSetting(AppName, "Listview\Selected", "Icon1", lNow) IsNot lNow Then
                DeleteSetting(AppName, "Listview\Selected")
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        Try
            Dim l As Integer = 1
            For Each lvi As ListViewItem In ListViewSelectedPayitems.Items
                ' Every row's Tag must hold an EntityAttributes object. A row that fails the cast
                ' ends the loop, and the rows after it are not saved.
                Dim attr As EntityAttributes = DirectCast(lvi.Tag, EntityAttributes)
                Dim tn As TreeNode = attr.NodeOriginal
                ' The path is the original tree node's FullPath plus the row text, so node
                ' "Roads\Signs" with row "S1" is stored as "Roads\Signs\S1".
                SaveSetting(AppName, "Listview\Selected", "Path" & l.ToString(), tn.FullPath & "\" & lvi.Text)
                SaveSetting(AppName, "Listview\Selected", "Icon" & l.ToString(), lvi.ImageIndex.ToString)
                SaveSetting(AppName, "Listview\Selected", "Description" & l.ToString(), Trim(attr.Description))
                SaveSetting(AppName, "Listview\Selected", "Layer" & l.ToString(), Trim(attr.Layer))
                SaveSetting(AppName, "Listview\Selected", "Block" & l.ToString(), Trim(attr.Block))
                l += 1
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes slFavorites back in the numbered Path/Icon/Description/Layer/Block layout that
    ''' ReadFavorites reads, starting at 1. The section is cleared first because ReadFavorites would
    ''' otherwise pick up leftover higher-numbered groups from a longer earlier list.
    ''' </summary>
    Private Sub StoreFavorites()

        Try
            Dim l As String = Now.ToUniversalTime
            If GetSetting(AppName, "TreeView\Favorites", "Icon1", l) IsNot l Then
                DeleteSetting(AppName, "TreeView\Favorites")
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        Try
            Dim l As Integer = 1

            ' Numbers follow the iteration order of slFavorites, not the numbers the favorites
            ' were originally read under.
            For Each keyvalue In slFavorites
                Dim sldItem As DictionaryEntry = keyvalue
                Dim fav As Favorite = sldItem.Value
                SaveSetting(AppName, "TreeView\Favorites", "Path" & l.ToString(), fav.Path)
                SaveSetting(AppName, "TreeView\Favorites", "Icon" & l.ToString(), fav.Image)
                SaveSetting(AppName, "TreeView\Favorites", "Description" & l.ToString(), fav.Description)
                SaveSetting(AppName, "TreeView\Favorites", "Layer" & l.ToString(), fav.Layer)
                SaveSetting(AppName, "TreeView\Favorites", "Block" & l.ToString(), fav.Block)
                l += 1
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The stored string is converted to an Integer on assignment, with a default of 283. A
    ''' non-numeric value, or a distance the split container rejects, is logged as a warning and the
    ''' current distance is kept.
    ''' </summary>
    Public Sub RestoreUCEntityManagerSettings()
        Try
            SplitContainerMainPayitemCategoriesAndListView.SplitterDistance = GetSetting(AppName, "TreeView\Settings\MainPalette", "SplitterDistance", "283")

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Warn("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Warn("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub UCEntityManager_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus

    End Sub

    Private Sub UCEntityManager_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

    End Sub

    ''' <summary>
    ''' Ignored while ListView_SelectedIndexChanged is driving the tree. Otherwise the main list is
    ''' shown in place of the filtered list and scrolled to the node's item.
    ''' </summary>
    Private Sub TreeViewPayitems_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewPayitems.AfterSelect

        If Not ListViewProcessing Then
            If Not ListViewPayitems.Visible Then
                ListViewPayitems.Visible = True
                ListViewFilteredPayitems.Visible = False
            End If
            Try
                Dim selectedTV As TreeNode
                selectedTV = TreeViewPayitems.SelectedNode
                If selectedTV IsNot Nothing Then
                    ' Tag.count is late-bound. A Tag with no Count member raises an error, which
                    ' is logged by the handlers below.
                    If selectedTV.Tag IsNot Nothing AndAlso selectedTV.Tag.count > 0 Then
                        Dim tvSelCol As Collection
                        tvSelCol = TryCast(selectedTV.Tag, Collection)
                        If tvSelCol IsNot Nothing Then
                            ' Collection is 1-based, and counting down keeps each Remove from
                            ' shifting entries not yet checked.
                            For i As Integer = tvSelCol.Count To 1 Step -1
                                If Not TypeOf tvSelCol.Item(i) Is ListViewItem Then
                                    tvSelCol.Remove(i)
                                End If
                            Next
                        End If
                        ' After pruning, item 1 is the first ListViewItem left. Unless it is the
                        ' first row, Previous is set to True and the row above it becomes the top row.
                        Dim SelectedLVI As ListViewItem = DirectCast(DirectCast(selectedTV.Tag, Microsoft.VisualBasic.Collection)(1), ListViewItem)
                        ' An item that has been removed from its list has no ListView and is
                        ' skipped, because SetListViewItem needs both the list and the item's
                        ' index.
                        If SelectedLVI.ListView IsNot Nothing Then
                            SetListViewItem(SelectedLVI, SelectedLVI.Index > 0)
                        End If
                    Else
                        ' For nodes without an item collection, the main list is searched for the
                        ' row whose Name equals the node's FullPath. This match is
                        ' case-insensitive because of Option Compare Text.
                        For Each lvi As ListViewItem In ListViewPayitems.Items
                            If lvi.Name = selectedTV.FullPath Then
                                SetListViewItem(lvi)
                                Exit For
                            End If
                        Next
                    End If
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Scrolls ListViewPayitems so that the given row, or with Previous the row above it, is the
    ''' top row. For a row at index 5 with Previous True, the row at index 4 becomes TopItem,
    ''' leaving one row of context above the target.
    ''' </summary>
    Private Sub SetListViewItem(ByVal lvi As ListViewItem, Optional Previous As Boolean = False)
        Dim currentItem As ListViewItem = lvi
        If Previous Then
            currentItem = lvi.ListView.Items(lvi.Index - 1)
        End If

        currentItem.EnsureVisible()
        ListViewPayitems.TopItem = currentItem
        ListViewPayitems.TopItem = currentItem
    End Sub

    ''' <summary>
    ''' A right-click only moves the tree selection to the node under the pointer, which raises
    ''' AfterSelect by itself. Other clicks call AfterSelect directly, so clicking the node that is
    ''' already selected still scrolls the list. The handler reads SelectedNode, not the node passed
    ''' in the event args.
    ''' </summary>
    Private Sub TreeViewEntity_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewPayitems.MouseClick

        If e.Button = Windows.Forms.MouseButtons.Right Then
            TreeViewPayitems.SelectedNode = TreeViewPayitems.GetNodeAt(e.X, e.Y)
        Else
            TreeViewPayitems_AfterSelect(sender, New TreeViewEventArgs(TreeViewPayitems.GetNodeAt(e.X, e.Y)))
        End If
    End Sub

    ''' <summary>
    ''' Only drags carrying text are accepted, shown as Move. Any other data leaves the effect at
    ''' None.
    ''' </summary>
    Private Sub ListViewPayitems_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewPayitems.DragEnter, ListViewFilteredPayitems.DragEnter
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    ''' <summary>
    ''' Drags the selected rows as a comma-prefixed list of indexes: selecting rows 3 and 7 gives
    ''' ",3,7". From the filtered list, each index is that of the row's TextFilterListViewItem. From
    ''' the main list, only rows with ImageIndex above 1 are included. With nothing eligible
    ''' selected, an empty string is dragged.
    ''' </summary>
    Private Sub ListViewPayitems_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewPayitems.ItemDrag, ListViewFilteredPayitems.ItemDrag
        Try
            Dim lstView As ListView

            lstView = DirectCast(sender, ListView)
            Dim keys As String = ""
            If lstView.Name = ListViewFilteredPayitems.Name Then
                For Each listviewitem As ListViewItem In lstView.SelectedItems
                    Dim indx As Integer = DirectCast(listviewitem.Tag, EntityAttributes).TextFilterListViewItem.Index
                    keys = keys & "," & indx.ToString
                Next
            Else
                For Each listviewitem As ListViewItem In lstView.SelectedItems
                    If listviewitem.ImageIndex > 1 Then
                        keys = keys & "," & listviewitem.Index.ToString
                    End If
                Next
            End If

            Me.DoDragDrop(keys, DragDropEffects.All)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

#Region "ListviewEvents"

    ''' <summary>
    ''' Remembers which of the two list views was last pressed, for use elsewhere in the class.
    ''' </summary>
    Private Sub ListView_MouseDown(sender As Object, e As MouseEventArgs) Handles ListViewPayitems.MouseDown, ListViewFilteredPayitems.MouseDown
        CurrentListView = CType(sender, ListView)
    End Sub

    Private Sub ListViewPayitems_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles ListViewPayitems.ItemSelectionChanged, ListViewFilteredPayitems.ItemSelectionChanged
        ' Rows whose Tag is a TreeNode are not added to the selected list. Only rows carrying
        ' other tag types are passed to AddSelectedLVI.
        If e.IsSelected AndAlso e.Item.Tag.GetType IsNot GetType(TreeNode) Then
            AddSelectedLVI(e.Item)
        End If
    End Sub

    Private Sub ListViewPayitems_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewPayitems.MouseDoubleClick, ListViewFilteredPayitems.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim lstView As ListView = CType(sender, ListView)
            ' A double-click that left no item selected does nothing. When drawing with checked
            ' items is on, placement goes through the Selected tab instead of starting from the
            ' focused item.
            If lstView.SelectedItems.Count = 0 Then Exit Sub
            ' The first selected row is passed to AddSelectedLVI before either branch runs.
            AddSelectedLVI(lstView.SelectedItems(0))
            If CheckBoxDrawWithCheckedPayItems.Checked Then
                Beep()
                ed_WriteMessage("Selected Pay Items List is Active")
                TabControl1.SelectedTab = TabPageSelected

            Else

                PlacementMode(CType(sender, ListView).FocusedItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds ListViewProcessing at True while the tree selection is changed, so the resulting
    ''' AfterSelect does not scroll the list back. The flag is reset after the Try block, and every
    ''' exception is caught, so it cannot remain set.
    ''' </summary>
    Public Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewPayitems.SelectedIndexChanged, ListViewFilteredPayitems.SelectedIndexChanged

        ListViewProcessing = True

        Try
            Dim lstview As ListView = CType(sender, ListView)

            If lstview.SelectedItems.Count > 0 Then
                SelectedPayitem = lstview.SelectedItems(0)
                ' The tooltip shows the second column, so a row with fewer than two columns raises
                ' an error that is logged.
                ToolTipsGeneral.SetToolTip(lstview, lstview.SelectedItems(0).SubItems(1).Text)

                Dim tn As TreeNode
                If SelectedPayitem.Tag.GetType Is GetType(TreeNode) Then
                    tn = DirectCast(SelectedPayitem.Tag, TreeNode)
                Else
                    SaveCurrentPayitemPath(SelectedPayitem)

                    Dim lvi As ListViewItem
                    ' For the filtered list, the row's TextFilterListViewItem is used to find the
                    ' node instead of the row itself.
                    If lstview.Equals(ListViewPayitems) Then
                        lvi = SelectedPayitem
                    Else
                        lvi = DirectCast(SelectedPayitem.Tag, EntityAttributes).TextFilterListViewItem
                    End If
                    ' A row that is its attribute's ListViewItemOriginal maps to NodeOriginal, and
                    ' any other row maps to NodeAlternate.
                    If lvi.Equals(DirectCast(lvi.Tag, EntityAttributes).ListViewItemOriginal) Then
                        tn = DirectCast(lvi.Tag, EntityAttributes).NodeOriginal
                    Else
                        tn = DirectCast(lvi.Tag, EntityAttributes).NodeAlternate
                    End If
                End If
                ' A Nothing node leaves the tree selection as it is.
                If tn IsNot Nothing Then
                    tn.EnsureVisible()
                    TreeViewPayitems.SelectedNode = tn

                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ListViewProcessing = False
    End Sub

#End Region

    ''' <summary>
    ''' With no checked rows, the draw-with-checked option is cleared and disabled. Checking any row
    ''' enables it and turns it on. Unchecking a row while others stay checked keeps the option
    ''' enabled without changing its checked state.
    ''' </summary>
    Private Sub ListViewSelectedPayitems_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles ListViewSelectedPayitems.ItemChecked
        If ListViewSelectedPayitems.CheckedItems.Count = 0 Then
            CheckBoxDrawWithCheckedPayItems.Checked = False
            CheckBoxDrawWithCheckedPayItems.Enabled = False
        Else
            CheckBoxDrawWithCheckedPayItems.Enabled = True
            If e.Item.Checked Then
                CheckBoxDrawWithCheckedPayItems.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same enable rule on a selection change, but never switches the option on.
    ''' </summary>
    Private Sub ListViewSelectedPayitems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewSelectedPayitems.SelectedIndexChanged
        If ListViewSelectedPayitems.CheckedItems.Count = 0 Then
            CheckBoxDrawWithCheckedPayItems.Checked = False
            CheckBoxDrawWithCheckedPayItems.Enabled = False
        Else
            CheckBoxDrawWithCheckedPayItems.Enabled = True
        End If
    End Sub

    Private Sub ToolStripMenuItemPavementMarkingTool_MouseHover(sender As Object, e As EventArgs) Handles ToolStripMenuItemPavementMarkingTool.MouseHover


    End Sub
End Class

End Namespace
