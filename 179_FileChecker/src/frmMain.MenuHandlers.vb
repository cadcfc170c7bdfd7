' Handlers and helpers behind the main form's menus, list views, check boxes and tree views. Mouse
' handlers store the list row or tree node under the cursor in SelectedListViewItem or
' SelectedNode, and the comment, open-file, open-folder, open-location and context-menu handlers
' later act on that stored value. Opening a project starts from the folder getPELTELINProjectsPath
' finds and ends in OpenProject. TestAll runs the checks by selecting main tabs in a fixed order,
' which raises the tab control's SelectedIndexChanged event. The shared StopProcessing flag lets a
' cancelled Open dialog or any step halt the sequence, and TestAll clears it on exit.
Imports System.IO
Imports Microsoft.Win32
''This Partial class contains UI related functions specific to frmMain.vb
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Row last hit by a mouse-down in any handled list view; it is Nothing when the press landed
    ''' on empty space.
    ''' </summary>
    Private SelectedListViewItem As ListViewItem
    ''' <summary>
    ''' Tree node that PeddsExtended adds the "Not Signed or Sealed" child to and removes its last
    ''' child from.
    ''' </summary>
    Private pxn As TreeNode

    Friend WithEvents CheckBoxSearchPreviousResults As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxSearchCheckedFilesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents TabPageReports As System.Windows.Forms.TabPage
    Friend WithEvents TreeViewReports As System.Windows.Forms.TreeView
    Friend WithEvents CheckBoxAllowMultipleRecords As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItemOpenFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemOpenFolder As System.Windows.Forms.MenuItem
    Friend WithEvents ListViewNotSignedSealedAll As System.Windows.Forms.ListView
    Friend WithEvents ListViewNotSignedSealed As System.Windows.Forms.ListView
    Friend WithEvents TabPageNotSignedSealed As System.Windows.Forms.TabPage
    Friend WithEvents TabPageSheetInfo As System.Windows.Forms.TabPage

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Tries the folder in the variable named by the PELTELIN_PROJECTS setting, then
    ''' PELTELIN2010_PROJECTS, then PELTELIN2008_Projects, then the ProjectPath registry value, and
    ''' returns the first one that exists. Each probe has its own Try, so an unset variable
    ''' (DirectoryInfo throws on Nothing) moves on to the next source.
    ''' </summary>
    Private Function getPELTELINProjectsPath() As String
        Dim fdotprojectspath As String = ""
        Try
            fdotprojectspath = System.Environment.GetEnvironmentVariable(My.Settings.PELTELIN_PROJECTS)
            If New DirectoryInfo(fdotprojectspath).Exists Then
                Return fdotprojectspath
            End If
        Catch
        End Try
        Try
            fdotprojectspath = System.Environment.GetEnvironmentVariable("PELTELIN2010_PROJECTS")
            If New DirectoryInfo(fdotprojectspath).Exists Then
                Return fdotprojectspath
            End If
        Catch
        End Try
        Try
            fdotprojectspath = System.Environment.GetEnvironmentVariable("PELTELIN2008_Projects")
            If New DirectoryInfo(fdotprojectspath).Exists Then
                Return fdotprojectspath
            End If
        Catch
        End Try
        Try
            ' The PELTELIN2004 key is preferred and SiteMenu is read only when it is absent. If
            ' neither key exists, GetValueNames throws and the outer Catch ends the search.
            Dim k As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\PELTELIN\PELTELIN2004\")
            ' OpenSubKey returns Nothing for a missing key, so the SiteMenu key is tried only when
            ' the PELTELIN2004 key isn't there.
            If k Is Nothing Then
                k = Registry.LocalMachine.OpenSubKey("SOFTWARE\PELTELIN\SiteMenu")
            End If
            Dim names = k.GetValueNames
            For Each n As String In names
                If n = "ProjectPath" Then
                    ' The first value named ProjectPath ends the loop. Its folder is kept only if
                    ' it exists; otherwise the result becomes "" and is returned that way.
                    fdotprojectspath = k.GetValue(n).ToString
                    Try
                        If New DirectoryInfo(fdotprojectspath).Exists Then
                        Else
                            fdotprojectspath = ""
                        End If
                        Exit For
                    Catch
                        fdotprojectspath = ""
                        Exit For
                    End Try
                End If
            Next
            k.Close()
        Catch
        End Try
        Return fdotprojectspath
    End Function

    ''' <summary>
    ''' Catch MouseDown event for the ListViews and find the ListViewSubItem that has been clicked. 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>used to access Kids subitems and speculatively assign Comments to them (on doubleclick)</remarks>
    Private Sub ListView_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles _
    ListViewInvalidFolderNames.MouseDown, ListViewExtraneous.MouseDown, ListViewMissing.MouseDown, _
    ListViewProjectFiles.MouseDown, ListViewDuplicateFileNames.MouseDown, ListViewDuplicateFileData.MouseDown, _
    ListViewMSFileNames.MouseDown, ListViewQCReport.MouseDown, ListViewPedds.MouseDown, _
    ListViewSignatureFiles.MouseDown, ListViewDiskFiles.MouseDown, ListViewRequiredEDFiles.MouseDown, _
    ListViewSheetInfo.MouseDown, ListViewSheetNDX.MouseDown

        Try
            ' GetItemAt returns Nothing when the press is not on a row, so clicking blank space
            ' clears the stored row for the handlers that read it later.
            SelectedListViewItem = DirectCast(sender, ListView).GetItemAt(e.X, e.Y)
        Catch
        End Try
    End Sub

    Private Sub ListViewAll_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles _
    ListViewProjectFilesAll.MouseDown, ListViewDuplicateFileDataAll.MouseDown, ListViewDuplicateFileNamesAll.MouseDown, _
    ListViewMSFileNamesAll.MouseDown, ListViewPeddsAll.MouseDown, ListViewSignatureFilesAll.MouseDown, _
    ListViewDiskFilesAll.MouseDown, ListViewSheetInfoAll.MouseDown, ListViewSheetNDXAll.MouseDown

        Try
            ' Same as ListView_MouseDown, for the "All" list views; both handlers write the same
            ' shared field.
            SelectedListViewItem = DirectCast(sender, ListView).GetItemAt(e.X, e.Y)
        Catch
        End Try
    End Sub

    Private Sub ListViewSheetInfoAll_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewSheetInfoAll.DoubleClick
        Try
            ' Reads the list's own selection, not SelectedListViewItem; with nothing selected the
            ' indexer throws and the Catch reports it in the status bar.
            Dim item As ListViewItem = CType(sender, ListView).SelectedItems(0)
            Dim fi As FileInfo
            ' Folder comes from the second column minus its first two characters. Example:
            ' ProjectPath "C:\P", column "xy\Plans", item "S1.dgn" gives C:\P\Plans\S1.dgn.
            fi = New FileInfo(ProjectPath & Mid(item.SubItems(1).Text, 3) & "\" & item.Text)
            If fi.Exists Then
                StatusBar1.Text = "External file open for, " & fi.FullName
                ' The status text goes back to "Ready" only when OpenFileCommand returns True;
                ' otherwise the "External file open" message stays.
                If OpenFileCommand(fi.FullName) Then StatusBar1.Text = "Ready"
            Else
                StatusBar1.Text = "File does not exist, " & fi.FullName
            End If
        Catch ex As Exception
            StatusBar1.Text = "Error opening file. Reason: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' These "All" lists get a message instead of the comment dialog. ListViewSheetInfoAll is not
    ''' in this list because its double-click opens the file instead.
    ''' </summary>
    Private Sub ListViewMiscellaneousAll_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    ListViewProjectFilesAll.DoubleClick, ListViewDuplicateFileDataAll.DoubleClick, ListViewDuplicateFileNamesAll.DoubleClick, _
    ListViewMSFileNamesAll.DoubleClick, ListViewPeddsAll.DoubleClick, ListViewSignatureFilesAll.DoubleClick, _
    ListViewDiskFilesAll.DoubleClick
        MsgBox("Comments not implemented for this listview")
    End Sub

    ''' <summary>
    ''' Inject method for MenuItemOpen_Click event, used for some Tests
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MenuItemOpenTest()
        ' Calls the Open handler directly with a placeholder sender, so code can open a project
        ' without a real menu click.
        MenuItemOpen_Click(New Object, New EventArgs)
    End Sub

    Private Sub MenuItemOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemOpen.Click
        Dim peltelinProjectsPath As String = getPELTELINProjectsPath()
        Try
            ' When no configured location is found, the currently open project's folder is the
            ' fallback. An empty ProjectPath makes DirectoryInfo throw, and the Catch leaves the
            ' start path blank.
            If peltelinProjectsPath = "" Then
                If New DirectoryInfo(ProjectPath).Exists Then
                    peltelinProjectsPath = ProjectPath
                End If
            End If
        Catch
            peltelinProjectsPath = ""
        End Try
        With FolderBrowserDialogProjectRoot
            .Description = "Navigate to PELTELIN project"
            If peltelinProjectsPath <> "" Then
                .SelectedPath = peltelinProjectsPath
            End If
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                OpenProject(.SelectedPath, False)
            Else
                ' Cancelling sets StopProcessing, which MenuItemOpenAndTestAll checks so that it
                ' does not go on to TestAll.
                StopProcessing = True
            End If
        End With
    End Sub
    ''' <summary>
    ''' Assign a Comment to a selected item, or display an error Message
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks> this will access the kids subItems and speculatively assign Comments to them (on doubleclick)</remarks>
    Private Sub ListViewComments_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            ListViewInvalidFolderNames.DoubleClick, ListViewExtraneous.DoubleClick, ListViewMissing.DoubleClick, _
            ListViewProjectFiles.DoubleClick, ListViewDuplicateFileNames.DoubleClick, ListViewDuplicateFileData.DoubleClick, _
            ListViewMSFileNames.DoubleClick, ListViewQCReport.DoubleClick, ListViewPedds.DoubleClick, _
            ListViewSignatureFiles.DoubleClick, ListViewDiskFiles.DoubleClick, ListViewRequiredEDFiles.DoubleClick, _
            ListViewSheetInfo.DoubleClick, MenuItemComment.Click

        ' Needs a row recorded by the MouseDown handlers; double-clicking or using the menu with
        ' no row hit does nothing.
        If SelectedListViewItem Is Nothing Then Exit Sub
        ' Rows with an empty first column are rejected, so comments attach only to rows that carry
        ' a name.
        If SelectedListViewItem.SubItems(0).Text = "" Then
            MsgBox("You can place a comment on this row. Design Name rows, only.")
            Exit Sub
        End If
        Dim fx As New frmComment
        frmComment.ShowDialog(SelectedListViewItem)
        ' After the dialog, the list and the row are passed to UpdateSortedList so the list
        ' reflects the edited row.
        UpdateSortedList(SelectedListViewItem.ListView, SelectedListViewItem)
    End Sub

    Private Sub MenuItemOpenFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemOpenFile.Click
        Try
            Dim item As ListViewItem = SelectedListViewItem
            Dim fi As FileInfo
            ' ListViewSheetInfoAll keeps the full file name in Text and the folder in column 2.
            ' The other lists keep the base name in Text, the extension in column 2 and the folder
            ' in column 3. Example: "A", "dgn", "xy\B" gives ProjectPath & "\B\A.dgn".
            If item.ListView Is ListViewSheetInfoAll Then
                fi = New FileInfo(ProjectPath & Mid(item.SubItems(1).Text, 3) & "\" & item.Text)
            Else
                fi = New FileInfo(ProjectPath & Mid(item.SubItems(2).Text, 3) & "\" & item.Text & "." & item.SubItems(1).Text)
            End If
            If fi.Exists Then
                StatusBar1.Text = "External file open for, " & fi.FullName
                If OpenFileCommand(fi.FullName) Then StatusBar1.Text = "Ready"
            Else
                StatusBar1.Text = "File does not exist, " & fi.FullName
            End If
        Catch ex As Exception
            StatusBar1.Text = "Error opening file. Reason: " & ex.Message
        End Try
    End Sub

    Private Sub MenuItemOpenFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemOpenFolder.Click
        ' With no stored row, the SubItems access throws and the Catch reports the error in the
        ' status bar.
        Try
            Dim fi As DirectoryInfo
            ' Uses the same folder column as MenuItemOpenFile_Click for each kind of list, again
            ' dropping the first two characters.
            If SelectedListViewItem.ListView Is ListViewSheetInfoAll Then
                fi = New DirectoryInfo(ProjectPath & Mid(SelectedListViewItem.SubItems(1).Text, 3))
            Else
                fi = New DirectoryInfo(ProjectPath & Mid(SelectedListViewItem.SubItems(2).Text, 3))
            End If
            If fi.Exists Then
                StatusBar1.Text = "External folder open for, " & fi.FullName
                If OpenFileCommand(fi.FullName) Then StatusBar1.Text = "Ready"
            Else
                StatusBar1.Text = "Folder does not exist, " & fi.FullName
            End If
        Catch ex As Exception
            StatusBar1.Text = "Error opening Folder. Reason: " & ex.Message
        End Try
    End Sub

    Private Sub MenuItemCommentsOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCommentsOpen.Click
        With OpenFileDialogComments
            ' Reset clears settings left from earlier uses of the shared dialog before new ones
            ' are applied.
            .Reset()
            .DefaultExt = "cmt"
            .FileName = "FileChecker.cmt"
            .Filter = "Comment files|*.cmt|All files|*.*"
            .InitialDirectory = ProjectPath
            .Title = "Open Project Comment Data"
            .CheckFileExists = True
            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                Dim fi As New FileInfo(.FileName)
                ' Without an open project nothing is loaded. Comments take effect only through
                ' OpenProject reloading the project, with True as its second argument.
                If ProjectPath <> "" Then
                    If MsgBox("Projects must be reloaded to apply comments. Read comments and reload proiject [OK]?", MsgBoxStyle.OkCancel, "Applying Comment Data") = MsgBoxResult.Ok Then
                        LoadComments(fi)
                        OpenProject(ProjectPath, True)
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub MenuItemCommentsSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCommentsSaveAs.Click
        ' SaveComments is called with True, unlike any other call this file makes to it.
        SaveComments(True)
    End Sub

    Private Sub ContextMenu1_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuMain.Popup
        Try
            ' With no stored row, this block hides the items and the Text access below throws into
            ' the empty Catch, so they stay hidden.
            If SelectedListViewItem Is Nothing Then
                MenuItemOpenFile.Visible = False
                MenuItemOpenFolder.Visible = False
                MenuItemSeparatorReload.Visible = False
            End If
            ' A row with empty text gets no open-file or open-folder entries. Any other row shows
            ' them again, undoing an earlier hide.
            If SelectedListViewItem.Text = "" Then
                MenuItemOpenFile.Visible = False
                MenuItemOpenFolder.Visible = False
                MenuItemSeparatorReload.Visible = False
            Else
                MenuItemOpenFile.Visible = True
                MenuItemOpenFolder.Visible = True
                MenuItemSeparatorReload.Visible = True
            End If
        Catch
        End Try
    End Sub

    Private Sub CheckBoxAllowMultipleRecords_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxAllowMultipleRecords.CheckedChanged
        ' Allowing multiple records clears and disables both search-restriction boxes. Unchecking
        ' does nothing here, so they stay disabled.
        If CheckBoxAllowMultipleRecords.Checked Then
            CheckBoxSearchCheckedFilesOnly.Checked = False
            CheckBoxSearchCheckedFilesOnly.Enabled = False
            CheckBoxSearchPreviousResults.Checked = False
            CheckBoxSearchPreviousResults.Enabled = False
        End If
    End Sub

    Private Sub MenuItemShowSignedSealed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemShowSignedSealed.Click
        Dim mnu As MenuItem = CType(sender, MenuItem)
        ' The menu item acts as a toggle, and its new checked state decides whether the tab is
        ' added or removed.
        mnu.Checked = Not (mnu.Checked)
        If mnu.Checked Then
            PeddsExtended(True)
        Else
            PeddsExtended(False)
        End If
    End Sub

    Private Sub PeddsExtended(ByVal Add As Boolean)
        ' Remembered before any change so the Else branch can restore the tab the user was on.
        Dim TabStatus As TabPage = TabControlPeddsFiles.SelectedTab
        If Add Then
            ' The tab page is filled with both list views and given its layout before it is added
            ' to the tab control, and then it is selected.
            TabPageNotSignedSealed.Controls.Add(Me.ListViewNotSignedSealedAll)
            TabPageNotSignedSealed.Controls.Add(Me.ListViewNotSignedSealed)
            Me.TabPageNotSignedSealed.Location = New System.Drawing.Point(4, 22)
            Me.TabPageNotSignedSealed.Name = "TabPageNotSignedSealed"
            Me.TabPageNotSignedSealed.Size = New System.Drawing.Size(622, 445)
            Me.TabPageNotSignedSealed.TabIndex = 4
            Me.TabPageNotSignedSealed.Text = "Not Signed/Sealed"
            TabControlPeddsFiles.Controls.Add(TabPageNotSignedSealed)
            TabControlPeddsFiles.SelectedTab = TabPageNotSignedSealed
            ' A child node is added under pxn for the new tab; the Else branch removes pxn's last
            ' child to undo this.
            Dim node As TreeNode = pxn.Nodes.Add("Not Signed or Sealed")
            node.Checked = False
            fmain.StatusBar1.Text = "This option enables a full list of files not found in Pedds signatories"
        Else
            TabControlPeddsFiles.Controls.Remove(TabPageNotSignedSealed)
            pxn.LastNode.Remove()
            Try
                ' If the removed tab was the one showing, TabPageManifestFiles is selected
                ' instead; otherwise the earlier selection is put back.
                If TabStatus Is TabPageNotSignedSealed Then
                    TabControlPeddsFiles.SelectedTab = TabPageManifestFiles
                Else
                    TabControlPeddsFiles.SelectedTab = TabStatus
                End If
            Catch
            End Try
            fmain.StatusBar1.Text = "Ready"
        End If
    End Sub

#End Region
    Private Sub MenuItemPSNamingOld_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemPSNamingOld.Click, MenuItemPSNamingNew.Click, MenuItemPSNamingBoth.Click
        Dim mnu As MenuItem = CType(sender, MenuItem)
        ' The clicked item is always checked and the other two are cleared, so exactly one of the
        ' three stays checked. Matching is by menu text, so two items with the same text would
        ' resolve to the first Case.
        mnu.Checked = True
        Select Case mnu.Text
            Case Me.MenuItemPSNamingOld.Text
                Me.MenuItemPSNamingNew.Checked = False
                Me.MenuItemPSNamingBoth.Checked = False
            Case MenuItemPSNamingNew.Text
                Me.MenuItemPSNamingOld.Checked = False
                Me.MenuItemPSNamingBoth.Checked = False
            Case MenuItemPSNamingBoth.Text
                Me.MenuItemPSNamingNew.Checked = False
                Me.MenuItemPSNamingOld.Checked = False
        End Select

    End Sub

    Private Sub MenuItemReloadData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemReloadData.Click
        Dim tp As TabPage = TabControlMain.SelectedTab
        ' Only the flag for the tab now shown is reset; a tab page not listed here leaves every
        ' flag unchanged.
        Select Case tp.Name
            Case TabPageDirectoryStructure.Name
                TabDirectoryStructure = False
            Case TabPageProjectFiles.Name
                TabProjectFiles = False
            Case TabPageMicroStationFiles.Name
                TabMicroStationFiles = False
            Case TabPagePeddsFiles.Name
                TabPeddsFiles = False
            Case TabPageQCReport.Name
                TabQCReport = False
            Case TabPageFileSearch.Name
                TabFileSearch = False
            Case TabPageSheetInfo.Name
                TabSheetInfo = False
            Case TabPageFileDistribution.Name
                TabFileDistribution = False
        End Select
        ' Selecting the same tab again raises no event, so the handler is called directly to act
        ' on the cleared flag.
        TabControlMain_SelectedIndexChanged(TabControlMain, New System.EventArgs)
    End Sub

    Private Sub CheckBoxSIShowAllFiles_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxSIShowAllFiles.CheckedChanged
        ' Exactly one of the two sheet lists is visible at a time. The note dialog appears only
        ' when switching to the full list and ShowNote2 is True.
        ListViewSheetInfoAll.Visible = CheckBoxSIShowAllFiles.Checked
        ListViewSheetInfo.Visible = Not (CheckBoxSIShowAllFiles.Checked)
        If CheckBoxSIShowAllFiles.Checked And ShowNote2 Then
            fNote2 = New frmNote
            fNote2.ShowDialog(Note2)
        End If
    End Sub

    Private Sub ListViewSheetInfoAll_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewSheetInfoAll.SelectedIndexChanged
    End Sub

    Private Sub MenuItemTestAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemTestAll.Click
        ' Cleared first so a stop left from an earlier run does not end this one at its first
        ' check.
        StopProcessing = False
        TestAll()
    End Sub
    Private Sub MenuItemSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSearch.Click
        Me.TabControlMain.SelectedTab = Me.TabPageFileSearch
    End Sub

    Private Sub MenuItemReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemReport.Click
        Me.TabControlMain.SelectedTab = Me.TabPageReports
    End Sub

    Private Sub MenuItemOpenAndTestAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemOpenAndTestAll.Click
        StopProcessing = False
        MenuItemOpenTest()
        ' The flag is reset before leaving so a cancelled Open does not block the next command.
        If StopProcessing Then StopProcessing = False : Exit Sub
        TestAll()
    End Sub
    Private Sub TestAll()

        Try
            ' Each step selects a tab and stops if StopProcessing has been set. The sheet-info and
            ' Pedds tabs are selected only when they are present in TabControlMain, and the run
            ' ends on the Reports tab.
            TabControlMain.SelectedTab = TabPageDirectoryStructure
            If StopProcessing Then Exit Sub
            TabControlMain.SelectedTab = TabPageMicroStationFiles
            If StopProcessing Then Exit Sub

            TabControlMain.SelectedTab = TabPageProjectFiles
            If StopProcessing Then Exit Sub
            If TabControlMain.Contains(TabPageSheetInfo) Then
                TabControlMain.SelectedTab = TabPageSheetInfo
                If StopProcessing Then Exit Sub
            End If
            If TabControlMain.Contains(TabPagePeddsFiles) Then
                TabControlMain.SelectedTab = TabPagePeddsFiles
                If StopProcessing Then Exit Sub
            End If
            TabControlMain.SelectedTab = TabPageReports
            Exit Sub


        Catch ex As Exception
        Finally
            ' Runs on every exit, including the early Exit Sub lines and swallowed exceptions, so
            ' the flag never outlives a run.
            StopProcessing = False
        End Try

    End Sub

    Private Sub MenuItem1_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Popup
        ' The comments menu is enabled only for a non-empty ProjectPath whose folder exists when
        ' the menu opens.
        If ProjectPath = "" Then
            MenuItemComments.Enabled = False
        ElseIf New DirectoryInfo(ProjectPath).Exists Then
            MenuItemComments.Enabled = True
        Else
            MenuItemComments.Enabled = False
        End If
    End Sub

    Private Sub MenuItemReadMeNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemReadMeNotes.Click
        Dim fx As New frmReadme
        ' Shown modeless, so the readme window can stay open while the main form is used.
        fx.Show()

    End Sub

    Private Sub TreeViewReports_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewReports.BeforeCheck
        If DigitalDelivery Then
            ' Nodes(key) looks up a top-level node by its Name key. While DigitalDelivery is True,
            ' checking or unchecking that node is cancelled; if no node has that key, the lookup
            ' gives Nothing and nothing is cancelled.
            If e.Node Is TreeViewReports.Nodes("Design Attributes") Then
                e.Cancel = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Together these decide whether CheckBoxSIShowAllFiles shows a note and what text the frmNote
    ''' dialog receives.
    ''' </summary>
    Private ShowNote2 As Boolean
    Private Note2 As String

    ''' <summary>
    ''' Node under the last click in TreeViewProject, or Nothing when the click missed every node.
    ''' </summary>
    Private SelectedNode As TreeNode
    Private Sub TreeViewProject_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeViewProject.MouseClick
        SelectedNode = TreeViewProject.GetNodeAt(e.Location)
    End Sub

    Private Sub MenuItemOpenLocation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemOpenLocation.Click
        Try
            If SelectedNode Is Nothing Then Exit Sub
            ' The node's FullPath is used directly as a folder path. If it does not name an
            ' existing folder, nothing happens and the status bar is left unchanged.
            Dim fi As New DirectoryInfo(SelectedNode.FullPath)
            If fi.Exists Then
                Me.StatusBar1.Text = "External folder open for, " & fi.FullName
                If OpenFileCommand(fi.FullName) Then Me.StatusBar1.Text = "Ready"
            End If
        Catch ex As Exception
            Me.StatusBar1.Text = "Error opening Folder. Reason: " & ex.Message
        End Try
    End Sub


End Class
