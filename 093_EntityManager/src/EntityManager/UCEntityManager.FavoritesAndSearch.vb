' Handles the entity manager control's top menu, cursor badge, favorites list, filter box and
' search box, each wired to Windows Forms events inside AutoCAD. Favorites are kept in two places:
' as tagged entries in the favorites drop-down and in slFavorites keyed by Favorite.Key. The add
' and remove paths update both places so they stay in step. The text filter and the column-click
' search both scan ListViewPayitems, clone matches into ListViewFilteredPayitems, link each clone
' back to its source and then swap which list is visible; clearing the filter swaps them back.
' Text boxes show a prompt marked by a special back color, and while docked left every other
' lost-focus event is swallowed. Option Compare Text makes every = and <> string test in this file
' ignore case.
Option Compare Text

#Region "Imports"

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

Imports System.IO
Imports System.Reflection

#End Region ' Imports

Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

#Region "Class Level Declarations"

#End Region ' Class Level Declarations

#Region "UI Events"

#Region "UI Top Menu"

    ''' <summary>
    ''' Both the Readme and About dialogs open modal through AutoCAD's Application.ShowModalDialog,
    ''' with frmMain as owner.
    ''' </summary>
    Private Sub ReadmeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReadmeToolStripMenuItem.Click

        Dim frmReadme As New formReadme
        Application.ShowModalDialog(frmMain, frmReadme)

    End Sub ' ReadmeToolStripMenuItem_Click

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click

        Dim frmAbout As New formAboutBox
        Application.ShowModalDialog(frmMain, frmAbout)

    End Sub ' AboutToolStripMenuItem_Click

    ''' <summary>
    ''' The log file is opened only if it exists on disk; otherwise the click does nothing and shows
    ''' no message.
    ''' </summary>
    Private Sub LogFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogFileToolStripMenuItem.Click

        Dim fi As New FileInfo(Log.Filepath)
        If fi.Exists Then OpenFileCommand(fi)

    End Sub ' LogFileToolStripMenuItem_Click

    ''' <summary>
    ''' Same existence check for the ZalroRaReferenceGuide path, so a missing guide is silently
    ''' ignored.
    ''' </summary>
    Private Sub ReferenceGuideToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReferenceGuideToolStripMenuItem.Click

        Dim fi As New FileInfo(ZalroRaReferenceGuide)
        If fi.Exists Then OpenFileCommand(fi)

    End Sub ' ReferenceGuideToolStripMenuItem_Click

#End Region ' UI Top Menu

#Region "SUB: ShowBadge(Show)"

    ''' <summary>
    ''' Marks the current entity as one this tool handles. Clearing isNotEMXEntity means a later
    ''' ShowBadge(False) leaves the badge in place. The hatch flag is stored in the shared
    ''' isEMXHatch before the badge is shown.
    ''' </summary>
    Public Shared Sub UnderEMXInfluence(Optional isHatch As Boolean = False)

        isNotEMXEntity = False
        isEMXHatch = isHatch
        ShowBadge(True)

    End Sub ' UnderEMXInfluence

    ''' <summary>
    ''' The badge image is converted from the bitmap resource once and cached in the shared _img.
    ''' Showing adds that image as a supplemental cursor image. Hiding removes the same cached
    ''' image, but only while isNotEMXEntity is True and a supplemental image is present. Example:
    ''' right after UnderEMXInfluence, ShowBadge(False) does nothing until isNotEMXEntity is set
    ''' True again.
    ''' </summary>
    Public Shared Sub ShowBadge(Show As Boolean)
        If Show = True Then
            If _img Is Nothing Then

                ' Convert the Resource image to a CursorBadgeResource object. 
                Using bitMap As New Bitmap(My.Resources.EMXTRUCK)
                    ' Conversion runs only while _img is Nothing, and Using disposes the temporary
                    ' Bitmap once the converted image has been produced.
                    _img = Autodesk.AutoCAD.Internal.Utils.ConvertBitmapToAcGiImageBGRA32Ex(bitMap)
                End Using
            End If
            ' add badge to cursor
            Dim cb As New CursorBadgeUtilities()
            cb.AddSupplementalCursorImage(_img, 1)
        Else
            If isNotEMXEntity Then
                Dim cb As New CursorBadgeUtilities()
                If cb.HasSupplementalCursorImage = True Then
                    ' remove badge from cursor.
                    If Not _img Is Nothing Then cb.RemoveSupplementalCursorImage(_img)
                End If
            End If
        End If

    End Sub ' ShowBadge

#End Region ' SUB: ShowBadge(Show)
#Region "UI Tree View"

    Private Sub ToolStripSearch_MouseEnter(sender As Object, e As EventArgs) Handles ToolStripSearch.MouseEnter

        ' Docking on the left side does not receive focus from mouse enter event.
        If ps.Dock.Equals(DockSides.Left) Then
            ToolStripSearch.Focus()
        End If

    End Sub ' ToolStripSearch_MouseEnter

#Region "SUB: FavoritesToolStripDropDownButton_DropDownOpening(sender, e)"

    ''' <summary>
    ''' Runs each time the favorites drop-down opens, so the Remove entry reflects the current
    ''' contents. It is enabled only when the drop-down holds more than three entries, which the
    ''' check treats as at least one favorite beyond the built-in entries.
    ''' </summary>
    Private Sub FavoritesToolStripDropDownButton_DropDownOpening(sender As Object, e As EventArgs) Handles FavoritesToolStripDropDownButton.DropDownOpening

        ' ensure that files exist within RemoveFromFavoritesToolStripMenuItem
        RemoveFromFavoritesToolStripMenuItem.Enabled = False
        If FavoritesToolStripDropDownButton.DropDownItems.Count > 3 Then
            RemoveFromFavoritesToolStripMenuItem.Enabled = True
        End If

    End Sub ' FavoritesToolStripDropDownButton_DropDownOpening

#End Region ' SUB: FavoritesToolStripDropDownButton_DropDownOpening(sender, e)
#Region "SUB: FavoritesToolStripDropDownButton_DropDownItemClicked(sender, e)"

    ''' <summary>
    ''' Only favorite entries carry a Tag (set in AddToFavorites), so clicks on untagged built-in
    ''' entries pass through to their own handlers. For a favorite, any running command is cancelled
    ''' before LocatePayitem navigates to the stored Favorite.
    ''' </summary>
    Private Sub FavoritesToolStripDropDownButton_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles FavoritesToolStripDropDownButton.DropDownItemClicked

        If e.ClickedItem.Tag IsNot Nothing Then
            SendCancel_Command(1) ' cancel command
            LocatePayitem(DirectCast(e.ClickedItem.Tag, Favorite), True)
        End If
    End Sub ' FavoritesToolStripDropDownButton_DropDownItemClicked

#End Region ' SUB: FavoritesToolStripDropDownButton_DropDownItemClicked(sender, e)
#Region "SUB: AddToFavoritesToolStripMenuItem_Click(sender, e)"

    ''' <summary>
    ''' Shared by two menu items. With the main list visible, every selected item is added under the
    ''' tree's selected node. With the filtered list visible, items may come from different folders,
    ''' so each one uses the NodeOriginal stored in its EntityAttributes tag. result becomes True if
    ''' at least one add succeeded, so selecting only existing favorites prints nothing.
    ''' </summary>
    Private Sub AddToFavoritesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAddFavorites2.Click, AddToFavoritesToolStripMenuItem.Click

        Dim tn As TreeNode
        Dim lvi As ListViewItem

        Dim result As Boolean = False ' return value for a message after favorites are added

        If ListViewPayitems.Visible Then

            ' listview
            If TreeViewPayitems.SelectedNode Is Nothing OrElse _
                ListViewPayitems.SelectedItems.Count = 0 Then Exit Sub

            For Each lvi In ListViewPayitems.SelectedItems
                tn = TreeViewPayitems.SelectedNode
                If AddToFavorites(tn, lvi) Then result = True
            Next

        Else

            ' filtered listiview
            If ListViewFilteredPayitems.SelectedItems.Count = 0 Then Exit Sub
            For Each lvi In ListViewFilteredPayitems.SelectedItems
                tn = DirectCast(lvi.Tag, EntityAttributes).NodeOriginal
                If AddToFavorites(tn, lvi) Then result = True
            Next

        End If

        If result Then
            ed_WriteMessage("Selected pay item(s) added to favorites list.")
        End If

    End Sub ' AddToFavoritesToolStripMenuItem_Click

#End Region ' SUB: AddToFavoritesToolStripMenuItem_Click(sender, e)
#Region "SUB: SaveCurrentPayitemPath(lvi)"

    ''' <summary>
    ''' Records the pay item as CurrentPath. The path is the full path of the item's original tree
    ''' node plus the item text; description, layer and block come from sub-items 1 to 3. Does
    ''' nothing before Initialized is set or when the item has no original node. Only AutoCAD
    ''' runtime exceptions are caught and logged here.
    ''' </summary>
    Private Sub SaveCurrentPayitemPath(lvi As ListViewItem)

        If Initialized Then
            Try
                Dim tn As TreeNode = DirectCast(lvi.Tag, EntityAttributes).NodeOriginal
                If tn IsNot Nothing Then
                    CurrentPath = New Favorite(tn.FullPath & "\" & lvi.Text)
                    CurrentPath.Description = lvi.SubItems(1).Text
                    CurrentPath.Layer = lvi.SubItems(2).Text
                    CurrentPath.Block = lvi.SubItems(3).Text
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End If

    End Sub ' SaveCurrentPayitemPath

#End Region ' SUB: SaveCurrentPayitemPath(lvi)
#Region "FUNCTION: AddToFavorites(tn, lvi) As Boolean"

    ''' <summary>
    ''' Builds a Favorite from a tree node and, optionally, a list item, and sets it as CurrentPath.
    ''' The favorite is added to both the drop-down and slFavorites unless its key is already
    ''' present. Returns True only when a new favorite was added; errors are logged and give False.
    ''' </summary>
    Private Function AddToFavorites(tn As TreeNode, lvi As ListViewItem) As Boolean

        AddToFavorites = False

        Try
            Dim fav As New Favorite()

            ' A list item whose Tag is a TreeNode stands for a folder rather than a pay item, so
            ' it is dropped and the favorite points at the tree node alone.
            If lvi IsNot Nothing AndAlso lvi.Tag IsNot Nothing AndAlso lvi.Tag.GetType() Is GetType(TreeNode) Then
                lvi = Nothing
            End If

            ' Example: tn.FullPath "Roads\Paving" with item "P-100" gives Path
            ' "Roads\Paving\P-100" and menu text "P-100 " followed by the description. Without an
            ' item, Path is just the node's path and the menu text starts with the node's text.
            Dim fName As String = tn.Text
            fav.Path = tn.FullPath
            If lvi IsNot Nothing Then
                fName = lvi.Text
                fav.Path &= "\" & lvi.Text
                fav.Image = lvi.ImageIndex
                fav.Description = lvi.SubItems(1).Text
                fav.Layer = lvi.SubItems(2).Text
                fav.Block = lvi.SubItems(3).Text
            End If

            ' CurrentPath is updated even when the favorite turns out to be a duplicate and
            ' nothing is added.
            CurrentPath = fav

            ' Checking fav.Key in slFavorites keeps the same favorite from appearing twice in the
            ' drop-down.
            If fav.Path.Trim IsNot "" AndAlso Not slFavorites.Contains(fav.Key) Then

                ' The new entry's Tag holds the Favorite. That Tag is what the favorites click
                ' handler and the remove list use to tell favorites from built-in entries.
                With FavoritesToolStripDropDownButton.DropDownItems.Add(fName & " " & fav.Description)
                    .Image = ImageListEntity.Images(fav.Image)
                    .Tag = fav
                End With

                slFavorites.Add(fav.Key, fav)
                AddToFavorites = True

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Function ' AddToFavorites(tn, lvi) As Boolean

#End Region ' FUNCTION: AddToFavorites(tn, lvi) As Boolean
#Region "SUB: RemoveFromFavoritesToolStripMenuItem_DropDownItemClicked(sender, e)"

    ''' <summary>
    ''' Each entry in the remove list carries, as its Tag, the favorites menu item it mirrors, and
    ''' that item's Tag is the Favorite. Both the menu entry and the slFavorites record are removed
    ''' so the two stay in step.
    ''' </summary>
    Private Sub RemoveFromFavoritesToolStripMenuItem_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles RemoveFromFavoritesToolStripMenuItem.DropDownItemClicked

        Dim tsmi As ToolStripMenuItem = DirectCast(e.ClickedItem.Tag, ToolStripMenuItem)
        Dim fav As Favorite = tsmi.Tag
        FavoritesToolStripDropDownButton.DropDownItems.Remove(tsmi)
        If slFavorites.Contains(fav.Key) Then slFavorites.Remove(fav.Key)

    End Sub ' RemoveFromFavoritesToolStripMenuItem_DropDownItemClicked

#End Region ' SUB: RemoveFromFavoritesToolStripMenuItem_DropDownItemClicked(sender, e)
#Region "SUB: RemoveFromFavoritesToolStripMenuItem_DropDownOpening(sender, e)"

    ''' <summary>
    ''' Rebuilt from scratch each time it opens so it mirrors the current favorites. It starts with
    ''' a disabled, checked title and a separator (the "-" text becomes one). Then it adds one entry
    ''' per tagged favorite, with the favorite's text and image. Untagged built-in entries are
    ''' skipped.
    ''' </summary>
    Private Sub RemoveFromFavoritesToolStripMenuItem_DropDownOpening(sender As Object, e As EventArgs) Handles RemoveFromFavoritesToolStripMenuItem.DropDownOpening

        Dim tsmi As ToolStripItem = Nothing
        Dim stsmi As ToolStripMenuItem
        RemoveFromFavoritesToolStripMenuItem.DropDownItems.Clear()
        stsmi = DirectCast(RemoveFromFavoritesToolStripMenuItem.DropDownItems.Add("Select Item to Remove"), ToolStripMenuItem)
        stsmi.Enabled = False
        stsmi.Checked = True
        RemoveFromFavoritesToolStripMenuItem.DropDownItems.Add("-")

        For Each tsmi In FavoritesToolStripDropDownButton.DropDownItems
            If tsmi IsNot Nothing AndAlso tsmi.Tag IsNot Nothing Then
                stsmi = DirectCast(RemoveFromFavoritesToolStripMenuItem.DropDownItems.Add(tsmi.Text), ToolStripMenuItem)
                stsmi.Image = tsmi.Image
                stsmi.Tag = tsmi
            End If
        Next

    End Sub ' RemoveFromFavoritesToolStripMenuItem_DropDownOpening

#End Region ' SUB: RemoveFromFavoritesToolStripMenuItem_DropDownOpening(sender, e)
#Region "SUB: OrganizeFavoritesToolStripMenuItem_Click(sender, e)"

    ''' <summary>
    ''' The organize dialog is disposed by Using once it closes.
    ''' </summary>
    Private Sub OrganizeFavoritesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OrganizeFavoritesToolStripMenuItem.Click

        Using frmFavorites As New formFavorites
            Application.ShowModalDialog(frmMain, frmFavorites)
        End Using

    End Sub ' OrganizeFavoritesToolStripMenuItem_Click

#End Region ' SUB: OrganizeFavoritesToolStripMenuItem_Click(sender, e)
#End Region ' UI Tree View

#Region "UI Payitem Filter"

    ''' <summary>
    ''' KeepFocus stays True while the filter box has focus; pressing Enter or losing focus sets it
    ''' back to False.
    ''' </summary>
    Private Sub ToolStripTextBoxFilter_GotFocus(sender As Object, e As EventArgs) Handles ToolStripTextBoxFilter.GotFocus
        ps.KeepFocus = True
    End Sub

    Private Sub ToolStripTextBoxFilter_KeyUp(sender As Object, e As KeyEventArgs) Handles ToolStripTextBoxFilter.KeyUp

        ' 13 is the Enter key code. Enter runs the filter, then moves selection to the filter
        ' button so the text box gives up focus.
        If e.KeyValue = 13 Then
            PayitemFilterSearch()
            ToolStripButtonPayitemFilter.Select()
            ps.KeepFocus = False
        End If

    End Sub ' ToolStripTextBoxFilter_KeyUp

    ''' <summary>
    ''' While docked left, the Static IsVisibleBug flag alternates between calls. The first
    ''' lost-focus event flips it to False, puts focus back and returns; the next flips it back to
    ''' True and carries on. When the handler carries on, a blank box gets the prompt and the
    ''' unfiltered list back, and KeepFocus is released.
    ''' </summary>
    Private Sub ToolStripTextBoxFilter_LostFocus(sender As Object, e As EventArgs) Handles ToolStripTextBoxFilter.LostFocus

        Static IsVisibleBug As Boolean = True

        ' If you click on the autocad command line it will reset the focus to 0 at the end of autocad command
        ' when the focus is set to 0, it will run this code again... if you reset the focus on lost event, 
        ' the focus will continue to change for normal messages like regapps setvar layer etc.
        '
        ' if the search tool is visibile then leave it like this for another two lost focus events
        ' this will prevent the search control from losing focus at the end of a command
        ' otherwise this will cause a poll to reset the focus to scroll through all of the objects.
        If ps.Dock.Equals(DockSides.Left) Then
            If IsVisibleBug Then
                IsVisibleBug = False
                ToolStripTextBoxFilter.Focus()
                Exit Sub
            Else
                IsVisibleBug = True
            End If
        End If

        If Trim(ToolStripTextBoxFilter.Text) = "" Then
            ShowFilterPrompt()
        End If
        ps.KeepFocus = False
    End Sub

    ''' <summary>
    ''' Puts the filter prompt back and shows the unfiltered list.
    ''' </summary>
    Private Sub ShowFilterPrompt()
        ' FilterTextBackcolor doubles as the marker that the prompt is showing; the MouseDown
        ' handler tests it to decide whether to clear the box.
        ToolStripTextBoxFilter.BackColor = FilterTextBackcolor
        ToolStripTextBoxFilter.Text = FilterTextPrompt
        ListViewFilteredPayitems.Visible = False
        ListViewPayitems.Visible = True
    End Sub

    ''' <summary>
    ''' Clears the box only while the prompt is showing, detected by its back color, so clicking
    ''' into the user's own filter text keeps it.
    ''' </summary>
    Private Sub ToolStripTextBoxFilter_MouseDown(sender As Object, e As MouseEventArgs) Handles ToolStripTextBoxFilter.MouseDown
        If ToolStripTextBoxFilter.BackColor = FilterTextBackcolor Then
            ToolStripTextBoxFilter.BackColor = Color.White
            ToolStripTextBoxFilter.Text = ""
        End If
    End Sub

    Private Sub ToolStripTextBoxFilter_TextChanged(sender As Object, e As EventArgs) Handles ToolStripTextBoxFilter.TextChanged

        If ToolStripTextBoxFilter.Text = FilterTextPrompt Then
        ElseIf ToolStripTextBoxFilter.Text = "" Then
        End If
    End Sub

#Region "SUB: ClearToolStripMenuItem_Click(sender, e)"

    Private Sub ClearToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearToolStripMenuItem.Click

        ToolStripTextBoxFilter.Text = ""
        ' With the text empty, the lost-focus handler restores the prompt and shows the main list
        ' again; ShowFilterPrompt does the same when that handler returns early on left docking.
        ToolStripTextBoxFilter_LostFocus(sender, e)
        ShowFilterPrompt()

    End Sub ' ClearToolStripMenuItem_Click

#End Region 'SUB: ClearToolStripMenuItem_Click(sender, e)
#Region "SUB: ReapplyToolStripMenuItem_Click(sender, e)"

    ''' <summary>
    ''' SaveLast holds the last filter run by PayitemFilterSearch. If SaveLast is empty, the search
    ''' exits at once and only the box text changes.
    ''' </summary>
    Private Sub ReapplyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReapplyToolStripMenuItem.Click

        ToolStripTextBoxFilter.Text = SaveLast
        ToolStripButtonPayitemFilter_ButtonClick(sender, e)

    End Sub ' ReapplyToolStripMenuItem_Click

#End Region 'SUB: ReapplyToolStripMenuItem_Click(sender, e)

    Private Sub ToolStripButtonPayitemFilter_ButtonClick(sender As Object, e As EventArgs) Handles ToolStripButtonPayitemFilter.ButtonClick

        PayitemFilterSearch()
    End Sub

    ''' <summary>
    ''' Blank and prompt text are skipped, so SaveLast only holds a real filter. Matching is a
    ''' case-insensitive substring test over name, description, layer and block joined together.
    ''' Matches are cloned into the filtered list, keyed by name plus description so each key
    ''' appears once, and each clone links back to its source through TextFilterListViewItem. The
    ''' first result's tree node is selected, and the filtered list is shown even when it is empty.
    ''' </summary>
    Private Sub PayitemFilterSearch()

        If ToolStripTextBoxFilter.Text = "" OrElse ToolStripTextBoxFilter.Text = FilterTextPrompt Then Exit Sub

        If ToolStripTextBoxFilter.Text <> FilterTextPrompt Then
            SaveLast = ToolStripTextBoxFilter.Text
        End If

        Try

            Dim MoreThan500 As Boolean = False
            Dim slText As String = ToolStripTextBoxFilter.Text
            Dim keyText As String = ""

            ' show filtered payitems
            ListViewFilteredPayitems.Items.Clear()
            For Each lvi As ListViewItem In ListViewPayitems.Items
                If lvi.ImageIndex > 1 Then 'skip over bullet1 bullet2 and directories
                    ' InStr returns the 1-based position, or 0 when the text is absent, and any
                    ' nonzero value counts as True. Example: filter "pav" against name "P-100" and
                    ' description "Paving" finds position 6 in "P-100Paving…", so the item
                    ' matches.
                    If InStr(lvi.Text & lvi.SubItems(1).Text & lvi.SubItems(2).Text & lvi.SubItems(3).Text, slText, CompareMethod.Text) Then
                        keyText = lvi.Text & lvi.SubItems(1).Text
                        If Not ListViewFilteredPayitems.Items.ContainsKey(keyText) Then
                            Dim lvichild As ListViewItem = DirectCast(lvi.Clone, ListViewItem)
                            lvichild.Name = keyText
                            DirectCast(lvichild.Tag, EntityAttributes).TextFilterListViewItem = lvi
                            ListViewFilteredPayitems.Items.Add(lvichild)

                            ' The prompt fires once, when the 501st match is added. Cancel stops
                            ' the scan with the 501 matches found so far; OK continues without
                            ' asking again.
                            If ListViewFilteredPayitems.Items.Count > 500 Then
                                If Not MoreThan500 Then
                                    MoreThan500 = True
                                    If MsgBox("More than 500 items found, continue searching?", MsgBoxStyle.OkCancel, "Filter by Search Text") <> MsgBoxResult.Ok Then
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            If ListViewFilteredPayitems.Items.Count > 0 Then
                ' The first match decides which tree node is revealed and selected in tvPayitems.
                Dim tn As TreeNode = DirectCast(ListViewFilteredPayitems.Items(0).Tag, EntityAttributes).NodeOriginal
                tn.EnsureVisible()
                tvPayitems.SelectedNode = tn
                ed_WriteMessage(ListViewFilteredPayitems.Items.Count.ToString & " pay items found.")
            Else
                ed_WriteMessage("No pay items found.")
            End If

            ' and toggle 
            ListViewFilteredPayitems.Visible = True
            ListViewPayitems.Visible = False

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

#End Region ' UI Payitem Filter

#Region "UI Payitem Data"

    ''' <summary>
    ''' Lists every pay item in ListViewPayitems whose text in the given column equals that of
    ''' SelectedPayitem, ignoring case under Option Compare Text. The full list is scanned whichever
    ''' list lv is; lv supplies only the header text for messages and the isPayItem check. Example:
    ''' clicking the layer column (2) while SelectedPayitem has "C-ROAD" there lists every item with
    ''' "C-ROAD" as its layer.
    ''' </summary>
    Private Sub ListViewItemMatches(column As Integer, lv As ListView)

        ' The Static guard is shared by all calls. A call arriving while another is still running
        ' returns without doing anything, and Finally clears the guard even after an error.
        Static bIsExecuting As Boolean = False

        Dim tn As TreeNode
        Dim lvi As ListViewItem
        Dim searchText As String
        Dim MoreThan500 As Boolean
        Dim add As Boolean = False

        ' Does nothing when SelectedPayitem has no sub-item at this column index; a blank value is
        ' reported rather than searched.
        If SelectedPayitem.SubItems.Count > column Then

            Dim ct As String = SelectedPayitem.SubItems(column).Text.Trim()

            If ct = "" Then
                ed_WriteMessage("Selected pay item data for """ & lv.Columns(column).Text & """ is empty.")
                Exit Sub
            End If

            If Not isPayItem(lv) Then
                ed_WriteMessage("Must select valid pay item data for search.")
                Exit Sub
            End If

            If Not bIsExecuting Then
                bIsExecuting = True
                lvi = Nothing
                ' The trimmed value above is only used to test for blank; the untrimmed text is
                ' what must match exactly.
                searchText = SelectedPayitem.SubItems(column).Text
                MoreThan500 = False
                Me.Cursor = Cursors.WaitCursor
                ed_WriteMessage("Searching for column data """ & lv.Columns(column).Text _
                                & """ = """ & searchText & """.")
                Try
                    ListViewFilteredPayitems.Items.Clear()
                    For Each lviSource As ListViewItem In ListViewPayitems.Items
                        If lviSource.ImageIndex > 1 Then 'skip over children not included in structure
                            add = (searchText = lviSource.SubItems(column).Text)
                            If add Then
                                ' Uses the same name-plus-description key as the text filter, so
                                ' each key appears once in the results.
                                If ListViewFilteredPayitems.Items.ContainsKey(lviSource.Text & lviSource.SubItems(1).Text) Then
                                    add = False
                                End If
                            End If
                            If add Then
                                lvi = DirectCast(lviSource.Clone, ListViewItem)
                                For Each sLVI As ListViewItem.ListViewSubItem In lvi.SubItems
                                    ' Dark green text sets column-match results apart from
                                    ' text-filter results.
                                    sLVI.ForeColor = Color.DarkGreen
                                Next
                                lvi.Name = lviSource.Text & lviSource.SubItems(1).Text
                                DirectCast(lvi.Tag, EntityAttributes).TextFilterListViewItem = lviSource
                                ListViewFilteredPayitems.Items.Add(lvi)
                                If ListViewFilteredPayitems.Items.Count > 500 Then
                                    If Not MoreThan500 Then
                                        MoreThan500 = True
                                        If MsgBox("More than 500 items found, continue searching?", MsgBoxStyle.OkCancel, "Filter by Column Text") <> MsgBoxResult.Ok Then
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                    If ListViewFilteredPayitems.Items.Count > 0 Then
                        ' Items(key) returns Nothing when the key is absent. The selected item is
                        ' found again in the new list by name plus description, falling back to
                        ' the first match.
                        If SelectedPayitem IsNot Nothing Then SelectedPayitem = ListViewFilteredPayitems.Items(SelectedPayitem.SubItems(0).Text & SelectedPayitem.SubItems(1).Text)
                        If SelectedPayitem Is Nothing Then SelectedPayitem = ListViewFilteredPayitems.Items(0)
                        SelectedPayitem.EnsureVisible()
                        ListViewFilteredPayitems.TopItem = SelectedPayitem
                        SelectedPayitem.Selected = True
                        tn = DirectCast(SelectedPayitem.Tag, EntityAttributes).NodeOriginal
                        tn.EnsureVisible()
                        tvPayitems.SelectedNode = tn
                        ed_WriteMessage(ListViewFilteredPayitems.Items.Count.ToString & " pay items found.")
                        ' and toggle 
                        ListViewFilteredPayitems.Visible = True
                        ' Unlike the text filter, the lists swap only when something was found, so
                        ' a search with no matches leaves the current view in place.
                        ListViewPayitems.Visible = False
                        ListViewFilteredPayitems.Focus()
                    Else
                        ed_WriteMessage("No pay items found for """ & lv.Columns(column).Text _
                                    & """ = """ & searchText & """.")
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Finally
                    Me.Cursor = Cursors.Default
                    bIsExecuting = False
                End Try
            Else
                Exit Sub
            End If
        End If

    End Sub ' ListViewItemMatches

    Private Sub ListViewPayitems_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListViewPayitems.ColumnClick

        ' Clicking column 0 or 1 (name and description) in the main list never starts a column
        ' search.
        If SelectedPayitem IsNot Nothing AndAlso e.Column <> 0 And Not e.Column = 1 Then ListViewItemMatches(e.Column, ListViewPayitems)

    End Sub ' ListViewPayitems_ColumnClick

    Private Sub ListViewFilteredPayitems_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListViewFilteredPayitems.ColumnClick

        ' In the filtered list, clicking column 0 or 1 clears the filter and returns to the full
        ' list. Any other column runs a fresh column search over the full list.
        If SelectedPayitem IsNot Nothing Then
            If e.Column = 0 Or e.Column = 1 Then
                ClearToolStripMenuItem_Click(sender, New System.EventArgs)
            Else
                ListViewItemMatches(e.Column, ListViewFilteredPayitems)
            End If
        End If

    End Sub ' ListViewFilteredPayitems_ColumnClick

#End Region ' UI Payitem Data

#Region "UI Item Search"

    Private Sub ToolStripButtonSearch_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSearch.Click
        SearchItemsTextNextOccurence(True)
    End Sub

    Private Sub ToolStripTextBoxSearch_GotFocus(sender As Object, e As EventArgs) Handles ToolStripTextBoxSearch.GotFocus
        ps.KeepFocus = True
    End Sub

    ''' <summary>
    ''' Searches on each edit as the user types, except for the prompt text or an empty box, and
    ''' only once frmMain exists.
    ''' </summary>
    Private Sub SearchToolStripTextBox_TextChanged(sender As Object, e As EventArgs) Handles ToolStripTextBoxSearch.TextChanged
        If frmMain IsNot Nothing Then
            If ToolStripTextBoxSearch.Text <> SearchTextPrompt AndAlso ToolStripTextBoxSearch.Text <> "" Then
                SearchItemsTextNext()
            End If
        End If
    End Sub

    Private Sub SearchToolStripTextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles ToolStripTextBoxSearch.KeyUp
        ' Enter repeats the search, then moves selection to the search button and releases
        ' KeepFocus.
        If e.KeyValue = 13 Then
            SearchItemsTextNext()
            ToolStripButtonSearch.Select()
            ps.KeepFocus = False
        End If
    End Sub ' SearchToolStripTextBox_KeyUp

    ''' <summary>
    ''' Uses the same alternating guard as the filter box, with its own Static flag. When the
    ''' handler carries on with a blank box, it restores SearchTextBackcolor and the prompt.
    ''' </summary>
    Private Sub SearchToolStripTextBox_LostFocus(sender As Object, e As EventArgs) Handles ToolStripTextBoxSearch.LostFocus

        Static IsVisibleBug As Boolean = True

        ' if the search button is pressed then lose focus is triggered, remove the focus and it runs this portion of the 
        ' code again immediately reseting the focus... adding isvisibile is visible focus bug for gamma branch.
        If ps.Dock.Equals(DockSides.Left) Then
            If IsVisibleBug Then
                IsVisibleBug = False
                ToolStripTextBoxSearch.Focus()
                Exit Sub
            Else
                IsVisibleBug = True
            End If
        End If

        If Trim(ToolStripTextBoxSearch.Text) = "" Then
            ToolStripTextBoxSearch.BackColor = SearchTextBackcolor
            ToolStripTextBoxSearch.Text = SearchTextPrompt
        End If
        ps.KeepFocus = False
    End Sub ' SearchToolStripTextBox_LostFocus

    ''' <summary>
    ''' As with the filter box, the back color shows that the prompt is up; the first click clears
    ''' the prompt and turns the box white.
    ''' </summary>
    Private Sub SearchToolStripTextBox_MouseDown(sender As Object, e As MouseEventArgs) Handles ToolStripTextBoxSearch.MouseDown

        If ToolStripTextBoxSearch.BackColor = SearchTextBackcolor Then
            ToolStripTextBoxSearch.BackColor = Color.White
            ToolStripTextBoxSearch.Text = ""
        End If
    End Sub ' SearchToolStripTextBox_MouseDown

#End Region ' UI Item Search

    Private Sub ToolStripDraw_MouseEnter(sender As Object, e As EventArgs) Handles ToolStripDraw.MouseEnter
        ' Docking on the left side does not receive focus from mouse enter event.
        If ps.Dock.Equals(DockSides.Left) Then
            ToolStripDraw.Focus()
        End If
    End Sub ' ToolStripDraw_MouseEnter
#End Region ' UI Events

#Region "Public Available"

#End Region ' Public Available

End Class ' UCEntityManager
End Namespace
