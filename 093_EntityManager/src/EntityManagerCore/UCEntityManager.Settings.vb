' Keeps the entity manager's favorites and selected pay items across sessions in the VB registry
' settings under AppName, and restores the control's layout. Loading reads numbered keys (Path1,
' Icon1, Description1 and so on) into the shared moduleMain.slFavorites and slSelected sorted
' lists, keyed by Favorite.Key. Each entry is then checked with LocatePayitem before it is shown
' in the favorites dropdown or the selected list view. SaveSettings writes the same numbered keys
' back after deleting the old section, together with the version, file dates, custom database path
' and current path. Option Compare Text makes string comparisons with = and <> case-insensitive,
' including the name and path matching below.
Option Compare Text

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports System.Reflection

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rebuilds the favorites list, keeping only entries whose path LocatePayitem still resolves,
    ''' and refreshes each kept entry's image index from the tree node or list item it resolved to.
    ''' </summary>
    Private Sub UpdateFavorites()

        Try
            'Build temporary sorted list of favorites
            Dim slFavorites As New SortedList

            'Test for pay item or category still exists.
            For Each slFav As DictionaryEntry In moduleMain.slFavorites
                Dim fav As Favorite = CType(slFav.Value, Favorite)
                ' The result is either a ListViewItem or a TreeNode. Any other type fails the
                ' TreeNode cast, which lands in the Catch below.
                Dim located As Object = moduleSearchPayitems.LocatePayitem(fav.Path, False)

                If located IsNot Nothing Then
                    'Update the favorite with latest information

                    If located.GetType Is GetType(ListViewItem) Then
                        fav.Image = CType(located, ListViewItem).ImageIndex
                    Else
                        fav.Image = CType(located, TreeNode).ImageIndex
                    End If
                    slFavorites.Add(fav.Key, fav)
                Else
                    Log.Warn($"Cound not locate Favorite's pay item or category. Removed, {slFav.Key.ToString} from Favorites.")
                End If
            Next

            ' The shared list is replaced only after the loop finishes. If an exception occurs
            ' partway, moduleMain.slFavorites keeps its old contents.
            moduleMain.slFavorites = slFavorites

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub
    ''' <summary>
    ''' Loads TreeView Favorites Dropdown Menu buttons from Favorites sorted list
    ''' </summary>
    Private Sub LoadFavoritesMenu()

        ' The order matters. Reading merges registry and database favorites, and the update drops
        ' ones that no longer resolve. The pruned list is saved into the database root, and only
        ' then is the menu rebuilt with the refreshed image indexes.
        ReadFavorites()

        UpdateFavorites()

        SaveProjectFavorites()

        UploadFavorites()

    End Sub

    Private Sub LoadSelectedPayItems()

        ' Fills slSelected from the registry before the list view is rebuilt from it.
        ReadSelectedPayItems()

        LoadSelectedListview()

    End Sub


#Region "Listview ( Selected Pay items )"

    ''' <summary>
    ''' Read TreeView selected Pay Items
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadSelectedPayItems()
        ' Registry keys are numbered from 1 (Path1, Icon1, …), matching the numbering used by
        ' StoreSelected.
        Dim n As Integer = 1

        Try
            'load pay items Selected
            Dim FavoriteItem As Favorite
            ' Reading stops at the first number whose Path is missing or blank, so a gap in the
            ' numbering hides all later entries.
            Do
                FavoriteItem = New Favorite
                FavoriteItem.Path = GetSetting(AppName, "ListView\Selected", "Path" & n.ToString, "")
                ' A non-numeric Icon value makes CInt throw. Reading then stops in the Catch, and
                ' items already added stay in slSelected.
                FavoriteItem.Image = CInt(GetSetting(AppName, "ListView\Selected", "Icon" & n.ToString, "0"))
                FavoriteItem.Description = GetSetting(AppName, "ListView\Selected", "Description" & n.ToString, "")
                FavoriteItem.Layer = GetSetting(AppName, "ListView\Selected", "Layer" & n.ToString, "")
                FavoriteItem.Block = GetSetting(AppName, "ListView\Selected", "Block" & n.ToString, "")
                n += 1

                If FavoriteItem.Path.Trim IsNot "" Then
                    ' When a key repeats, the first entry read is kept and later ones are ignored.
                    If Not slSelected.Contains(FavoriteItem.Key) Then
                        slSelected.Add(FavoriteItem.Key, FavoriteItem)
                    Else
                    End If
                End If
            Loop Until FavoriteItem.Path.Trim Is ""

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub
    ''' <summary>
    ''' The list view is cleared outside the Try. A failure partway through therefore leaves only
    ''' the items added so far.
    ''' </summary>
    Private Sub LoadSelectedListview()

        'CLEAR LISTVIEW
        ListViewSelectedPayitems.Items.Clear()

        Try
            'load Selected pay items Listview
            Dim fav As Favorite, SourceLVI As ListViewItem, DestinationLVI As ListViewItem

            For Each dict As DictionaryEntry In moduleMain.slSelected

                fav = CType(dict.Value, Favorite)

                Dim located As Object = moduleSearchPayitems.LocatePayitem(fav.Path, False)

                ' Entries that no longer resolve, or that resolve to a TreeNode rather than a
                ' ListViewItem, are left out of the view but stay in slSelected.
                If located IsNot Nothing Then

                    If located.GetType Is GetType(ListViewItem) Then

                        SourceLVI = CType(located, ListViewItem)

                        DestinationLVI = New ListViewItem(SourceLVI.Text)
                        ' The name joins the item text and its first subitem. For example, text
                        ' "A1" with subitem "Curb" gives "A1Curb".
                        DestinationLVI.Name = SourceLVI.Text & SourceLVI.SubItems(1).Text
                        DestinationLVI.SubItems.Add(SourceLVI.SubItems(1).Text)

                        ' Without this, WinForms ignores the subitem's own BackColor and paints
                        ' the whole row with the item style.
                        DestinationLVI.UseItemStyleForSubItems = False
                        DestinationLVI.BackColor = moduleMain.BackColorNormal
                        DestinationLVI.SubItems(1).BackColor = moduleMain.BackColorData

                        ' Items from lvPayitems already carry the symbol collection in their Tag.
                        ' Items from the other list carry an EntityAttributes, and the Tag is
                        ' taken from its TextFilterListViewItem.
                        If SourceLVI.ListView.Name = lvPayitems.Name Then
                            'Set DestinationLVI's Tag equal to the lvPayitem.Tag [A collection of Pay Item Symbols. 1. Plan Symbol 2. Profile View Symbol. 3. Profile Symbol.]
                            DestinationLVI.Tag = SourceLVI.Tag
                        Else
                            'Where the Tag equals the EntityAttributes
                            DestinationLVI.Tag = CType(SourceLVI.Tag, EntityAttributes).TextFilterListViewItem.Tag
                        End If


                        ListViewSelectedPayitems.Items.Add(DestinationLVI)

                    End If
                End If
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    'Menus ( Favorites )
    Public Sub UploadFavorites()

        Dim section As Integer = 0, path As String = "", nodeName As String = ""

        Try
            Dim UpToDate As ToolStripItem
            ' Walks the dropdown from the end back to ToolStripSeparatorBeginFavorites, removing
            ' every item after it and keeping the fixed items above it. Going backwards keeps
            ' RemoveAt from shifting items not yet visited. If the separator is absent, every item
            ' is removed.
            For MenuCnt As Integer = FavoritesToolStripDropDownButton.DropDownItems.Count - 1 To 0 Step -1
                If FavoritesToolStripDropDownButton.DropDownItems(MenuCnt).Name = NameOf(ToolStripSeparatorBeginFavorites) Then
                    Exit For
                Else
                    FavoritesToolStripDropDownButton.DropDownItems.RemoveAt(MenuCnt)
                End If
            Next


            For Each dict As DictionaryEntry In moduleMain.slFavorites
                Dim fav As Favorite = CType(dict.Value, Favorite)
                ' The menu text uses the last path segment. For "Roads\Signs\Stop", InStrRev
                ' returns the 1-based position 12 of the last backslash, and Substring(12)
                ' (zero-based) yields "Stop". A path with no backslash is used whole.
                path = StripSlash(fav.Path)

                section = InStrRev(path, "\")
                If section > 0 Then
                    nodeName = path.Substring(section)
                Else
                    nodeName = path
                End If

                'Update Favorites Menu
                UpToDate = FavoritesToolStripDropDownButton.DropDownItems.Add(nodeName & " " & fav.Description)
                ' An image index outside ImageListEntity throws. The Catch then leaves the menu
                ' holding only the favorites added so far.
                UpToDate.Image = ImageListEntity.Images(fav.Image)
                ' The Favorite itself is kept on the menu item, so the entry carries its full
                ' path, layer and block.
                UpToDate.Tag = fav
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Loads favorites from the registry first, then adds any from the database root whose key is
    ''' not already present. A key found in both places keeps the registry copy.
    ''' </summary>
    Private Sub ReadFavorites()

        'FAVORITES 
        Dim n As Integer = 1

        Try

            'load pay items favorites 
            Dim fav As Favorite
            Do
                fav = New Favorite
                fav.Path = GetSetting(AppName, "TreeView\Favorites", "Path" & n.ToString, "")
                ' As in ReadSelectedPayItems, a non-numeric Icon value ends reading through the
                ' Catch, and the database favorites below are then skipped.
                fav.Image = CInt(GetSetting(AppName, "TreeView\Favorites", "Icon" & n.ToString, "0"))
                fav.Description = GetSetting(AppName, "TreeView\Favorites", "Description" & n.ToString, "")
                fav.Layer = GetSetting(AppName, "TreeView\Favorites", "Layer" & n.ToString, "")
                fav.Block = GetSetting(AppName, "TreeView\Favorites", "Block" & n.ToString, "")

                n += 1

                ' A blank path both skips the entry and ends the loop.
                If fav.Path.Trim IsNot "" Then
                    If Not slFavorites.Contains(fav.Key) Then
                        slFavorites.Add(fav.Key, fav)
                    Else
                    End If
                End If
            Loop Until fav.Path.Trim Is ""

            'Temp kluge to update favorites with PID versus path
            Log.Info("Favorites list read from Registry successfully.")

            ' The database root, its Favorites and Favorites.Items are each checked for Nothing
            ' before the loop.
            If EntityManagerDatabase.Root IsNot Nothing Then
                If EntityManagerDatabase.Root.Favorites IsNot Nothing Then
                    If EntityManagerDatabase.Root.Favorites.Items IsNot Nothing Then
                        For Each fa As Favorite In EntityManagerDatabase.Root.Favorites
                            If Not slFavorites.Contains(fa.Key) Then slFavorites.Add(fa.Key, fa)
                        Next
                        Log.Info("Favorites list read from pay items database successfully.")
                    End If
                End If
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Save Favorites to drawing file.
    ''' </summary>
    Public Sub SaveProjectFavorites()

        Try

            ' Nothing is written when no database root is loaded. The root then keeps whatever
            ' Favorites it already had.
            If EntityManagerDatabase.Root IsNot Nothing Then
                'FAVORITES
                '----------

                Favorites.Clear()

                ' Each sorted-list entry is turned into a Favorite through the DictionaryEntry
                ' constructor and added to Favorites.Instance, which was cleared just above.
                For Each slFav As DictionaryEntry In moduleMain.slFavorites
                    Favorites.Instance.Add(New Favorite(slFav))
                Next

                ' The root receives the shared Favorites.Instance object, refilled from
                ' moduleMain.slFavorites.
                EntityManagerDatabase.Root.Favorites = Favorites.Instance
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub


    Public Sub SaveSettings()
        ' StoreFavorites and StoreSelected each catch their own errors, so a failure there does
        ' not stop the version, dates and path from being saved below.
        Try

            'FAVORITES
            StoreFavorites()

            'SELECTED
            StoreSelected()


            'VERSION ( Assembly File Version )
            Dim dllVersion As String = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileMajorPart &
                "." & FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileMinorPart & "." &
                FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileBuildPart

            SaveSetting(AppName, "Version", "LastSession", dllVersion)


            'Config File Modify Date
            SetConfigFileModifyDate()

            SetDefaultDatabaseFileAttributes()

            SaveSetting(AppName, "Database", "Custom", Proj.CustomDatabasePath)

            'Save Current Path
            SaveSetting(AppName, "TreeView\CurrentPath", "Path", CurrentPath.Path)
            ' The image index is saved as text, so reading it back needs a numeric conversion.
            SaveSetting(AppName, "TreeView\CurrentPath", "Icon", CStr(CurrentPath.Image))
            SaveSetting(AppName, "TreeView\CurrentPath", "Description", CurrentPath.Description)
            SaveSetting(AppName, "TreeView\CurrentPath", "Layer", CurrentPath.Layer)
            SaveSetting(AppName, "TreeView\CurrentPath", "Block", CurrentPath.Block)

            Log.Info("Settings saved to Registry.")

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try


    End Sub
    Private Sub SetConfigFileModifyDate()

        ' Looks for AppName & ".dll.config" in the folder of the executing assembly.
        Dim configFile As New IO.FileInfo(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location),
                                                          AppName & ".dll.config"))

        If configFile.Exists Then
            ' LastWriteTime is implicitly converted to a string in the current culture's date
            ' format before it is stored.
            Dim strModifyDate As String = configFile.LastWriteTime
            SaveSetting(AppName, "Version", "ModifyDate", strModifyDate)
        End If

    End Sub

    Public Sub SetDefaultDatabaseFileAttributes()

        Dim fiDatabaseFile As IO.FileInfo

        ' Uses the override database file from My.Settings when its resolved path is not empty,
        ' and PELTELINDatabaseFile otherwise.
        If GetSettingVariablePath(My.Settings.OverrideDatabaseFile) <> "" Then
            fiDatabaseFile = New IO.FileInfo(GetSettingVariablePath(My.Settings.OverrideDatabaseFile))
        Else
            fiDatabaseFile = New IO.FileInfo(PELTELINDatabaseFile)
        End If

        ' ModifyDateDB is written only when the file exists. Otherwise the previously stored value
        ' stays.
        If fiDatabaseFile.Exists Then
            Dim strModifyDateDB As String = fiDatabaseFile.LastWriteTime
            SaveSetting(AppName, "Version", "ModifyDateDB", strModifyDateDB)
        End If
    End Sub
    Private Sub StoreSelected()

        Try

            ' The current UTC time as text serves as a default that a stored Icon1 value would not
            ' match. Any other result means the section exists, and it is deleted so entries from
            ' a longer earlier list do not survive with higher numbers.
            Dim n As String = Now.ToUniversalTime

            'Delete Selected if they exist
            If GetSetting(AppName, "Listview\Selected", "Icon1", n) IsNot n Then DeleteSetting(AppName, "Listview\Selected")

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try


        ' A separate Try lets the entries be written even when the delete above failed.
        Try
            Dim LVI As ListViewItem, ed As EntityAttributes, tn As TreeNode, k As Integer = 1

            For Each LVI In ListViewSelectedPayitems.Items
                ed = CType(LVI.Tag, EntityAttributes)
                ' The Tag is treated as an EntityAttributes. The stored path is rebuilt from its
                ' original tree node plus the item text, which is the form ReadSelectedPayItems
                ' hands to LocatePayitem.
                tn = ed.NodeOriginal
                SaveSetting(AppName, "Listview\Selected", "Path" & k.ToString, tn.FullPath & "\" & LVI.Text)
                SaveSetting(AppName, "Listview\Selected", "Icon" & k.ToString, CStr(LVI.ImageIndex))
                SaveSetting(AppName, "Listview\Selected", "Description" & k.ToString, Trim(ed.Description))
                SaveSetting(AppName, "Listview\Selected", "Layer" & k.ToString, Trim(ed.Layer))
                SaveSetting(AppName, "Listview\Selected", "Block" & k.ToString, Trim(ed.Block))
                k += 1
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub
    ''' <summary>
    ''' Same delete-then-write pattern as StoreSelected, but for moduleMain.slFavorites.
    ''' </summary>
    Private Sub StoreFavorites()

        Try
            Dim n As String = Now.ToUniversalTime

            'Delete Favorites if they exist
            If GetSetting(AppName, "TreeView\Favorites", "Icon1", n) IsNot n Then DeleteSetting(AppName, "TreeView\Favorites")

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try


        Try
            Dim k As Integer = 1
            Dim fav As Favorite

            ' Entries are written in sorted-key order with k starting at 1. ReadFavorites
            ' therefore sees the same numbering and order.
            For Each slFav As DictionaryEntry In moduleMain.slFavorites
                fav = CType(slFav.Value, Favorite)
                SaveSetting(AppName, "TreeView\Favorites", "Path" & k.ToString, fav.Path)
                SaveSetting(AppName, "TreeView\Favorites", "Icon" & k.ToString, CStr(fav.Image))
                SaveSetting(AppName, "TreeView\Favorites", "Description" & k.ToString, fav.Description)
                SaveSetting(AppName, "TreeView\Favorites", "Layer" & k.ToString, fav.Layer)
                SaveSetting(AppName, "TreeView\Favorites", "Block" & k.ToString, fav.Block)
                k += 1
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try


    End Sub

    Public Sub RestoreUCEntityManagerSettings()

        Try
            'Split Container
            SplitContainerMainPayitemCategoriesAndListView.SplitterDistance = CInt(GetSetting(AppName, "TreeView\Settings\MainPalette", "SplitterDistance", "283"))

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Warn($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Warn($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try


    End Sub

    Private Sub UCEntityManager_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus

    End Sub

    Private Sub UCEntityManager_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

    End Sub



#Region "TreeView"
    ''' <summary>
    ''' Trigger the event that fires everytime the mouse button is clicked..
    ''' </summary>
    Private Sub TreeViewPayitems_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeViewPayitems.AfterSelect

        ' Returns at once while ListViewProcessing is set.
        If ListViewProcessing = True Then Exit Sub

        ' Brings the main pay item list back into view in place of the filtered list.
        If ListViewPayitems.Visible = False Then
            ListViewPayitems.Visible = True
            ListViewFilteredPayitems.Visible = False
        End If

        Dim lvi As ListViewItem

        'ListView Properties
        Try

            Dim nTreeNode As TreeNode = TreeViewPayitems.SelectedNode
            If nTreeNode Is Nothing Then Exit Sub

            ' Tag.count is resolved at run time, so a node Tag of any type with a Count of zero or
            ' more falls to the name search below.
            If nTreeNode.Tag IsNot Nothing AndAlso nTreeNode.Tag.count > 0 Then

                'Populates Nodes with ListViewItem from Tag collection 

                Dim col As Collection = TryCast(nTreeNode.Tag, Collection)
                If col IsNot Nothing Then
                    Dim cnt As Integer = col.Count

                    'Purpose:  Remove Selected Nodes from PI Palette Tag Collection
                    For ColIndex As Integer = cnt To 1 Step -1
                        ' Collection indexes start at 1, and removing an entry shifts the later
                        ' ones. Iterating from the end keeps every remaining index valid.
                        If TryCast(col(ColIndex), ListViewItem) Is Nothing Then col.Remove(ColIndex)
                    Next
                End If

                'Populates ListView Control
                lvi = CType(CType(nTreeNode.Tag, Collection)(1), ListViewItem)
                ' The item is scrolled to only while it still belongs to a ListView.
                If lvi.ListView IsNot Nothing Then
                    ' Passing True scrolls the list so that the item before this one becomes the
                    ' top row.
                    SetListViewItem(lvi, True)
                End If

            Else

                'Allow View pay item symbol ( Added listview item to the node tag. ) Previous Design:  Autofilter

                For Each lvi In ListViewPayitems.Items
                    ' The list is searched for the item whose Name equals the node's full path,
                    ' compared case-insensitively. Only the first match is used.
                    If lvi.Name = nTreeNode.FullPath Then
                        SetListViewItem(lvi, False)
                        Exit For
                    End If

                Next

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As System.Exception
            Log.Error($"Exception in: {MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try


    End Sub
    Private Sub SetListViewItem(lvi As ListViewItem, Optional Previous As Boolean = False)

        Dim lviNext As ListViewItem = lvi
        ' When Previous is True, the item one row earlier becomes the top item. For example, item
        ' index 5 makes index 4 the top row. Index 0 has no earlier row and stays as it is.
        If Previous AndAlso lvi.Index > 0 Then
            lviNext = lvi.ListView.Items(lvi.Index - 1)
        End If

        ' EnsureVisible scrolls the chosen item into view, and setting TopItem then places it at
        ' the top of ListViewPayitems.
        lviNext.EnsureVisible()
        ListViewPayitems.TopItem = lviNext
        ListViewPayitems.TopItem = lviNext

    End Sub

#End Region

End Class
End Namespace
