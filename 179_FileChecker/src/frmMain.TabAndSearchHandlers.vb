#Region "Imports"
Imports System.IO
Imports System.Drawing.Printing
Imports FileChecker.modTitleKeys
Imports FileChecker.modMain
Imports FileChecker.modUtilities
Imports FileChecker.modFileSearch
Imports FileChecker.modReport
Imports FileChecker.modDirectoryStructure
Imports FileChecker.modSheetInfo
Imports FileChecker.modProjectFiles
Imports FileChecker.modMicroStationFiles
Imports FileChecker.modPeddsFiles
#End Region 'Imports

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Menus"
#Region "<   Tab control Event Handlers>"
    ''' <summary>
    ''' Each page loads its data once per project. The Tab* flag is set only when the load succeeds,
    ''' so a failed load is retried the next time the page is selected. The Try catches every
    ''' exception, so the cursor is always reset after the message box.
    ''' </summary>
    Private Sub TabControlMain_SelectedIndexChanged _
           (ByVal sender As System.Object, _
            ByVal e As System.EventArgs) _
              Handles _
              TabControlMain.SelectedIndexChanged

        'This event handler for the main tab control calls the appropriate process sub
        '  when necessary. 
        'Each page is processed only once per project.

        Dim Message As String = "Ready"

        'Disable Signed Sealed Menu Item
        MenuItemShowSignedSealed.Enabled = False

        Try

            'Get the selected TabIndex of the main tab control
            Dim SelectedTabIndex As Integer = CType(sender, TabControl).SelectedTab.TabIndex

            'Set the mouse pointer to hourglass.
            Me.Cursor = Cursors.WaitCursor

            'Which tab is it?
            Select Case SelectedTabIndex

                ' The cases compare TabIndex values, so each page's TabIndex must be unique within
                ' the main tab control.
                Case TabPageDirectoryStructure.TabIndex ' The Main Page
                    'Do nothing to main Tree View control

                Case TabPageProjectFiles.TabIndex 'Project Files
                    'Validate that project is loaded
                    If Not ProjectIsLoaded(sender) Then Exit Select

                    'Set the selected tab to tab Project Files
                    CType(sender, TabControl).SelectedTab = TabPageProjectFiles
                    'Hide the show all files checkbox when the Required ED Files page is selected
                    If TabControlProjectFiles.SelectedTab Is TabPageRequiredEDFiles Then
                        ' Needed here as well, because TabControlProjectFiles_SelectedIndexChanged
                        ' does not fire when only the main tab changes.
                        CheckBoxShowAllFiles.Visible = False
                    End If

                    'Is this sub already processed for this project?
                    If TabProjectFiles = True Then Exit Select 'No need to process it again

                    'Process this sub
                    StatusBar1.Text = "Processing - One moment please."
                    If LoadProjectFiles() Then
                        'Set flag showing sub has been processed. Only need to process it once
                        TabProjectFiles = True
                    Else
                        TabProjectFiles = False
                        Message = "Project files processing finished with error(s)."
                    End If

                Case TabPageFileDistribution.TabIndex 'File Distribution
                    'Validate project is loaded
                    If Not ProjectIsLoaded(sender) Then Exit Select

                    'Set the selected tab to tab TabPageFileDistribution
                    CType(sender, TabControl).SelectedTab = TabPageFileDistribution


                    'Is this sub already processed for this project?
                    If TabFileDistribution = True Then Exit Select 'No need to process it again

                    'Process this sub
                    StatusBar1.Text = "Processing - One moment please."
                    If LoadFileDistribution() Then
                        'Set flag showing sub has been processed. Only need to process it once
                        TabFileDistribution = True
                    Else
                        TabFileDistribution = False
                        Message = "File Distribution processing finished with error(s)."
                    End If

                Case TabPageMicroStationFiles.TabIndex 'MicroStation Files
                    'Validate that project is loaded
                    If Not ProjectIsLoaded(sender) Then Exit Select

                    'Set the selected tab to tab TabPageMicroStationFiles
                    CType(sender, TabControl).SelectedTab = TabPageMicroStationFiles

                    'Is this sub already processed for this project?
                    If TabMicroStationFiles = True Then Exit Select 'No need to process it again

                    'Process this sub
                    StatusBar1.Text = "Processing - One moment please."
                    ' Repaints the form so the status text shows before the blocking load starts.
                    Me.Refresh()
                    If LoadMicroStationFiles() Then
                        'Set flag showing sub has been processed. Only need to process it once
                        TabMicroStationFiles = True
                    Else
                        TabMicroStationFiles = False
                        Message = "MicroStation files processing finished with error(s)."
                    End If

                Case TabPageSheetInfo.TabIndex 'Sheet Info
                    'Validate that project is loaded
                    If Not ProjectIsLoaded(sender) Then Exit Select

                    'Set the selected tab to tab TabPageSheetInfo
                    CType(sender, TabControl).SelectedTab = TabPageSheetInfo

                    'Is this sub already processed for this project?
                    If TabSheetInfo = True Then Exit Select 'No need to process it again

                    'Process this sub
                    StatusBar1.Text = "Processing - One moment please."
                    Me.Refresh()
                    ' Uses And rather than AndAlso, so LoadProjectSheetInfo2 runs even when
                    ' LoadProjectSheetInfo1 fails. The page is marked done only when both succeed.
                    If LoadProjectSheetInfo1() And LoadProjectSheetInfo2() Then
                        'Set flag showing sub has been processed. Only need to process it once
                        TabSheetInfo = True
                    Else
                        TabSheetInfo = False
                        Message = "Sheet Info data processing finished with error(s)."
                    End If

                ' Enabled before the project check, so the menu item is available on this page
                ' even with no project loaded. Every other page leaves it disabled from the top of
                ' the handler.
                Case TabPagePeddsFiles.TabIndex 'Pedds Files
                    'Enable Signed Sealed Menu Item
                    MenuItemShowSignedSealed.Enabled = True
                    'Validate that project is loaded
                    If Not ProjectIsLoaded(sender) Then Exit Select

                    'Set the selected tab to tab TabPagePeddsFiles
                    CType(sender, TabControl).SelectedTab = TabPagePeddsFiles

                    'Is this sub already processed for this project?
                    If TabPeddsFiles = True Then Exit Select 'No need to process it again

                    'Process this sub
                    StatusBar1.Text = "Processing - One moment please."
                    If LoadPeddsFiles() Then
                        'Set flag showing sub has been processed. Only need to process it once
                        TabPeddsFiles = True
                    Else
                        TabPeddsFiles = False
                        Message = "Pedds processing finished with error(s)."
                    End If

                Case TabPageFileSearch.TabIndex 'File Search
                    'Validate that project is loaded
                    If Not ProjectIsLoaded(sender) Then Exit Select

                    'Set the selected tab to tab TabFileSearch
                    CType(sender, TabControl).SelectedTab = TabPageFileSearch

                    'Is this sub already processed for this project?
                    If TabFileSearch = True Then Exit Select 'No need to process it again

                    'Process this sub
                    StatusBar1.Text = "Initializing Search - One moment please."
                    ' InitFileSearch reports no failure, so this page is always marked as done.
                    InitFileSearch()
                    'Set flag showing sub has been processed. Only need to process it once
                    TabFileSearch = True
                    StatusBar1.Text = "Ready"

                Case TabPageReports.TabIndex 'Reports

                    'Validate that project is loaded
                    If Not ProjectIsLoaded(sender) Then Exit Select

                    'Set the selected tab to tab Reports
                    CType(sender, TabControl).SelectedTab = TabPageReports

                    'Initialize the TreeView control
                    With TreeViewReports
                        'Enable nodes depending on what pages have been visited, in other words loaded

                        .Nodes(TK.Reports.ToString).Nodes(TK.Directory_Structure.ToString).Tag = TreeViewProject.Nodes.Count > 0
                        .Nodes(TK.Reports.ToString).Nodes(TK.Project_Files.ToString).Tag = TabProjectFiles

                        .Nodes(TK.Reports.ToString).Nodes(TK.MicroStation_Files.ToString).Tag = TabMicroStationFiles
                        .Nodes(TK.Reports.ToString).Nodes(TK.MicroStation_Files.ToString).Nodes(TK.Quality_Control_Reports.ToString).Checked = CType(.Nodes(TK.Reports.ToString).Nodes(TK.MicroStation_Files.ToString).Tag, Boolean)

                        ' The Sheet Info and Pedds pages may be absent from the main tab control.
                        ' Their report nodes then keep whatever Tag they had before.
                        If TabControlMain.TabPages.Contains(TabPageSheetInfo) Then
                            .Nodes(TK.Reports.ToString).Nodes(TK.Sheet_Info.ToString).Tag = TabSheetInfo
                        End If

                        If TabControlMain.TabPages.Contains(TabPagePeddsFiles) Then
                            .Nodes(TK.Reports.ToString).Nodes(TK.Pedds_Files.ToString).Tag = TabPeddsFiles
                        End If

                        .Nodes(TK.Reports.ToString).Nodes(TK.File_Search.ToString).Tag = TabFileSearch

                        'Disable Reports node
                        .Nodes(TK.Reports.ToString).Tag = False
                        'Check nodes which are enabled, if any
                        Dim tn As TreeNode
                        ' The Reports node is enabled when any child is enabled. Every enabled
                        ' child is checked again on each visit, so a report the user unchecked
                        ' earlier comes back checked. A child whose Tag was never set converts to
                        ' False.
                        For Each tn In .Nodes(TK.Reports.ToString).Nodes

                            If CType(tn.Tag, Boolean) Then
                                'enable reports node
                                .Nodes(TK.Reports.ToString).Tag = True
                                'Programatically  check node
                                tn.Checked = True
                            End If
                        Next
                    End With


            End Select

            'Check if any project is loaded 
            If TreeViewProject.Nodes.Count = 0 Then Message = "Please select project, Use File->Open Project, to begin."

            StatusBar1.Text = Message

        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        Finally

        End Try

        'Set the mouse pointer back to normal.
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' All the list view ColumnClick handlers sort the clicked column the same way. Errors are
    ''' swallowed without a message.
    ''' </summary>
    Private Sub ListViewsPFSort_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
                Handles _
                ListViewInvalidFolderNames.ColumnClick, _
                ListViewExtraneous.ColumnClick, _
                ListViewMissing.ColumnClick, _
                ListViewSheetInfoAll.ColumnClick, _
                ListViewSheetInfo.ColumnClick

        ' The _ ColumnClick event is generated when a column is clicked.
        'Sorts columns when column header clicked
        'For Project files tab
        Try
            Dim Listview1 As ListView = CType(sender, ListView)
            SortListview(Listview1, e.Column, SortOrder.None)
        Catch
        End Try
    End Sub
    Private Sub ListViewsSort_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
               Handles _
               ListViewProjectFiles.ColumnClick, _
               ListViewProjectFilesAll.ColumnClick, _
               ListViewDuplicateFileDataAll.ColumnClick, _
               ListViewDuplicateFileNamesAll.ColumnClick, _
               ListViewDuplicateFileNames.ColumnClick, _
               ListViewDuplicateFileData.ColumnClick, _
               ListViewRequiredEDFiles.ColumnClick, _
               ListViewSearchResults.ColumnClick

        ' The _ ColumnClick event is generated when a column is clicked.
        'Sorts columns when column header clicked
        Try
            Dim Listview1 As ListView = CType(sender, ListView)
            SortListview(Listview1, e.Column, SortOrder.None)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached at run time.
    ''' </summary>
    Private Sub ListViewIndexFilesAll_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewIndexFilesAll.ColumnClick
        Try
            Dim Listview1 As ListView = CType(sender, ListView)
            SortListview(Listview1, e.Column, SortOrder.None)
        Catch
        End Try
    End Sub

    Private Sub ListViewsSortMS_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
               Handles _
               ListViewMSFileNames.ColumnClick, _
               ListViewMSFileNamesAll.ColumnClick, _
               ListViewQCReport.ColumnClick
        ' The _ ColumnClick event is generated when a column is clicked.
        'Sorts columns when column header clicked
        Try
            Dim Listview1 As ListView = CType(sender, ListView)
            SortListview(Listview1, e.Column, SortOrder.None)
        Catch
        End Try
    End Sub
    Private Sub ListViewsSortPedds_ColumnClick _
                 (ByVal sender As Object, _
                  ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
                    Handles _
                    ListViewPeddsAll.ColumnClick, _
                    ListViewPedds.ColumnClick, _
                    ListViewSignatureFilesAll.ColumnClick, _
                    ListViewSignatureFiles.ColumnClick, _
                    ListViewDiskFilesAll.ColumnClick, _
                    ListViewDiskFiles.ColumnClick

        ' The _ ColumnClick event is generated when a column is clicked.
        'Sorts columns when column header clicked
        Try
            Dim Listview1 As ListView = CType(sender, ListView)
            SortListview(Listview1, e.Column, SortOrder.None)
        Catch
        End Try
    End Sub
#End Region '<   Tab control Event Handlers>

#Region "<Menu Event Handlers>"
    Private Sub MenuItemOpenFile1_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                  Handles MenuItemFile1.Click

        OpenProject(MenuItemFile1.Text, False)
    End Sub
#End Region '<Menu Event Handlers>

#End Region '<Menus>

#Region "<Listview Event Handlers>"
    ''' <summary>
    ''' Meant for single-column lists. Column 0 is set to the control width less 4 pixels.
    ''' </summary>
    Private Sub ListView_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                        Handles _
                            ListViewExtraneous.SizeChanged, _
                            ListViewMissing.SizeChanged
        'this handler is only for single column fill
        Dim Listview1 As ListView = CType(sender, ListView)
        'resize the listview columns 0 to fill listview
        Listview1.Columns(0).Width = Listview1.Width - 4

    End Sub
#End Region

#Region "<AllFiles Checkbox Event Handlers>"
    Dim WithEvents fNote As frmNote
    Dim WithEvents fNote2 As frmNote
    ''' <summary>
    ''' Each "All" list and its filtered partner are exclusive: exactly one is visible. The note is
    ''' shown modally on every switch to "all" until the user ticks the note's checkbox.
    ''' </summary>
    Private Sub CheckBoxShowAllFiles_CheckedChanged(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                                Handles CheckBoxShowAllFiles.CheckedChanged

        ListViewProjectFilesAll.Visible = CheckBoxShowAllFiles.Checked
        ListViewDuplicateFileNamesAll.Visible = CheckBoxShowAllFiles.Checked
        ListViewDuplicateFileDataAll.Visible = CheckBoxShowAllFiles.Checked
        ListViewSheetNDXAll.Visible = CheckBoxShowAllFiles.Checked

        ListViewProjectFiles.Visible = Not CheckBoxShowAllFiles.Checked
        ListViewDuplicateFileNames.Visible = Not CheckBoxShowAllFiles.Checked
        ListViewDuplicateFileData.Visible = Not CheckBoxShowAllFiles.Checked
        ListViewSheetNDX.Visible = Not CheckBoxShowAllFiles.Checked


        'Show Note
        If CheckBoxShowAllFiles.Checked And ShowNote Then
            fNote = New frmNote

            fNote.ShowDialog(Me.Note1)

        End If
    End Sub

    Private Sub fNote_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles fNote.Closing
        ' ShowNote is shared by the project files, MicroStation and Pedds show-all boxes, so
        ' opting out once hides the note for all three.
        ShowNote = Not fNote.CheckBoxShowThisNote.Checked
    End Sub

    Private Sub fNote2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles fNote2.Closing
        ShowNote2 = Not fNote2.CheckBoxShowThisNote.Checked
    End Sub

    Private Sub CheckBoxMSShowAll_CheckedChanged(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles CheckBoxMSShowAll.CheckedChanged

        ListViewMSFileNamesAll.Visible = CheckBoxMSShowAll.Checked
        ListViewMSFileNames.Visible = Not CheckBoxMSShowAll.Checked

        'Show Note
        If CheckBoxMSShowAll.Checked And ShowNote Then
            fNote = New frmNote

            fNote.ShowDialog(Me.Note1)

        End If
    End Sub

    Private Sub CheckBoxPeddsShowAll_CheckedChanged(ByVal sender As System.Object, _
                                                                ByVal e As System.EventArgs) _
                                                            Handles CheckBoxPeddsShowAll.CheckedChanged

        ListViewPeddsAll.Visible = CheckBoxPeddsShowAll.Checked
        ListViewPedds.Visible = Not CheckBoxPeddsShowAll.Checked

        ListViewDiskFilesAll.Visible = CheckBoxPeddsShowAll.Checked
        ListViewDiskFiles.Visible = Not CheckBoxPeddsShowAll.Checked

        ListViewSignatureFilesAll.Visible = CheckBoxPeddsShowAll.Checked
        ListViewSignatureFiles.Visible = Not CheckBoxPeddsShowAll.Checked

        ListViewIndexFilesAll.Visible = CheckBoxPeddsShowAll.Checked
        ListViewIndexFiles.Visible = Not CheckBoxPeddsShowAll.Checked

        ListViewNotSignedSealedAll.Visible = CheckBoxPeddsShowAll.Checked
        ListViewNotSignedSealed.Visible = Not CheckBoxPeddsShowAll.Checked

        'Show Note
        If CheckBoxPeddsShowAll.Checked And ShowNote Then
            fNote = New frmNote

            fNote.ShowDialog(Me.Note1)

        End If
    End Sub

#End Region

#Region "<Miscellaneous Event Handlers>"

    Private Sub ComboBoxQCFileList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxQCFileList.SelectedIndexChanged
        QCReportStatus = True
        ' The selected item's text is used as a file path. QCReportStatus ends True only when the
        ' file exists and processing succeeds.
        Dim fiQCReportFile As New System.IO.FileInfo(ComboBoxQCFileList.SelectedItem.ToString)

        If fiQCReportFile.Exists Then

            QCReportStatus = ProcessSelectedQCReport(ComboBoxQCFileList.SelectedItem.ToString)
            If Not QCReportStatus Then
                StatusBar1.Text = "Failed to process QC Report, " & ComboBoxQCFileList.SelectedItem.ToString
            Else
                StatusBar1.Text = "Ready"
            End If
        Else
            'nothing to process
            QCReportStatus = False
            StatusBar1.Text = "Nothing to process."

        End If


    End Sub

    ''' <summary>
    ''' The Required ED and Miscellaneous pages have no "all" list to switch to. Errors, such as no
    ''' selected tab, are ignored.
    ''' </summary>
    Private Sub TabControlProjectFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlProjectFiles.SelectedIndexChanged
        'Hide the show all files checkbox for Required ED and Miscellaneous tabs because they only have one type of data
        Try
            Select Case CType(sender, TabControl).SelectedTab.TabIndex
                Case TabPageRequiredEDFiles.TabIndex
                    CheckBoxShowAllFiles.Visible = False


                Case TabPageMiscellaneous.TabIndex
                    CheckBoxShowAllFiles.Visible = False


                Case Else
                    CheckBoxShowAllFiles.Visible = True
            End Select
        Catch

        End Try
    End Sub

#End Region '<Miscellaneous Event Handlers>

#Region "<Method tp initialize tab page File Search>"

    ''' <summary>
    ''' The five fixed presets come first, then one entry per slAllProjectFileTypes value. Clearing
    ''' first keeps repeated calls from adding duplicate entries. "[All Types]" must stay identical
    ''' to the literal tested in ButtonSearch_Click.
    ''' </summary>
    Private Sub InitFileSearch()


        'Add elements to Names filter
        With ComboBoxTypeFilter
            .Items.Clear()
            .Items.Add("[All Types]")
            .Items.Add("*.dgn,*.shg,*.plg")
            .Items.Add("*.dgn,*.shg,*.plg,*.ps")
            .Items.Add("*.doc,*.txt,*.rtf")
            .Items.Add("*.inp,*.dat,*.i*")
            'Add file types
            Dim de As DictionaryEntry
            For Each de In slAllProjectFileTypes
                .Items.Add(de.Value.ToString)
            Next

            'Initialize File Search related
            ResetFileSearch()

        End With

    End Sub

#End Region '<Method tp initialize tab page File Search>

#Region "<File Search Controls - Event Handlers>"

    ''' <summary>
    ''' Search code compares against the exact placeholder strings, so this normalizes the three
    ''' filter controls to them. Blank input becomes the placeholder. Any text containing the
    ''' placeholder words, in any case, is replaced by it, so " ALL names " becomes "[All Names]".
    ''' Matching is by control Name, so a renamed control is no longer normalized.
    ''' </summary>
    Private Sub Text_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBoxNameFilter.Validating, ComboBoxTypeFilter.Validating, TextBoxSearchText.Validating
        Dim oCtrl As Control = CType(sender, Control)
        oCtrl.Text = oCtrl.Text.Trim()


        Try
            If oCtrl.Text = "" Then
                Select Case oCtrl.Name
                    Case "TextBoxNameFilter"
                        CType(sender, TextBox).Text = "[All Names]"
                    Case "ComboBoxTypeFilter"
                        CType(sender, ComboBox).Text = "[All Types]"
                    Case "TextBoxSearchText"
                        CType(sender, TextBox).Text = "[Ignore Text]"
                End Select
            Else
                Select Case oCtrl.Name
                    Case "TextBoxNameFilter"
                        If InStr(TextBoxNameFilter.Text, "all names", CompareMethod.Text) Then
                            TextBoxNameFilter.Text = "[All Names]"
                        End If
                    Case "ComboBoxTypeFilter"
                        If InStr(ComboBoxTypeFilter.Text, "all types", CompareMethod.Text) Then
                            ComboBoxTypeFilter.Text = "[All Types]"
                        End If
                    Case "TextBoxSearchText"
                        If InStr(TextBoxSearchText.Text, "ignore text", CompareMethod.Text) Then
                            TextBoxSearchText.Text = "[Ignore Text]"
                        End If
                End Select
            End If

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub


    Private Sub CheckBoxSearchPreviousResults_CheckedChanged _
                            (ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles CheckBoxSearchPreviousResults.CheckedChanged
        'allow user to serach checked files only if using previous search results as source file list
        CheckBoxSearchCheckedFilesOnly.Enabled = CheckBoxSearchPreviousResults.Checked

    End Sub

    Private Sub CheckBoxSearchCheckedFilesOnly_CheckedChanged _
                        (ByVal sender As System.Object, _
                         ByVal e As System.EventArgs) Handles CheckBoxSearchCheckedFilesOnly.CheckedChanged

        ListViewSearchResults.CheckBoxes = CheckBoxSearchCheckedFilesOnly.Checked
        If ListViewSearchResults.CheckBoxes Then
            ' A width of 20 shows the check box column. A width of 0 hides it while check boxes
            ' are off.
            ColumnHeaderBoxes.Width = 20
        Else
            ColumnHeaderBoxes.Width = 0
        End If

    End Sub

#End Region '<File Search Controls - Event Handlers>

#Region "<TreeViewReports - Event Handlers"

    ''' <summary>
    ''' Copies cNode's checked state to every descendant, depth first.
    ''' </summary>
    Private Sub CheckNodes(ByVal cNode As TreeNode)

        Dim aNode As TreeNode
        For Each aNode In cNode.Nodes

            aNode.Checked = cNode.Checked
            CheckNodes(aNode)

        Next

    End Sub

    ''' <summary>
    ''' Acts only when the starting node is checked. Each newly checked parent is then checked
    ''' itself, so the whole chain up to the root ends up checked. An unchecked starting node
    ''' changes nothing here.
    ''' </summary>
    Private Sub CheckParent(ByVal cNode As TreeNode)

        While Not (cNode.Parent Is Nothing)

            If cNode.Checked = True Then cNode.Parent.Checked = True
            cNode = cNode.Parent

        End While

    End Sub

    ''' <summary>
    ''' Leaves each ancestor checked exactly when at least one of its children is checked. The
    ''' parent is cleared and then checked again on the first checked child found. This runs after
    ''' CheckParent, so for a checked node the chain stays checked.
    ''' </summary>
    Private Sub UnCheckParent(ByVal cNode As TreeNode)

        'if any node is checked dont uncheck parent node
        While Not (cNode.Parent Is Nothing)

            Dim aNode As TreeNode
            For Each aNode In cNode.Parent.Nodes
                'Uncheck node
                cNode.Parent.Checked = False
                'If node is checked then recheck parent node
                If aNode.Checked = True Then
                    cNode.Parent.Checked = True
                    Exit For
                End If

            Next
            'Process next node
            cNode = cNode.Parent

        End While

    End Sub

    ''' <summary>
    ''' Setting Checked on a node inside this handler raises AfterCheck again. The Static
    ''' WorkingIsIdle flag keeps those nested calls from cascading, so only the user's own click
    ''' drives the update. The order matters: the clicked node's children follow it first, then its
    ''' ancestors are checked, then each ancestor is recomputed from its children. The report button
    ''' is enabled only while the root is checked.
    ''' </summary>
    Private Sub TreeViewReports_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewReports.AfterCheck
        Static WorkingIsIdle As Boolean = True
        Dim RootNode As TreeNode = TreeViewReports.Nodes(0)
        Dim TagNode As TreeNode = e.Node

        'Check and uncheck nodes
        If WorkingIsIdle Then
            WorkingIsIdle = False
            'check or uncheck children of selected node depending on the value of  the selected node
            If TagNode Is RootNode Then
                'Root node
                CheckNodes(RootNode)
            Else
                'Not root node
                CheckNodes(TagNode)
            End If
            'Check parent nodes if selected node node is checked
            CheckParent(TagNode)
            'Uncheck parent nodes if selected node node is unchecked
            UnCheckParent(TagNode)
            WorkingIsIdle = True
        End If
        'Enable report button if root node is checked
        ButtonCreateReport.Enabled = RootNode.Checked

    End Sub

#End Region '<TreeViewReports - Event Handlers

#Region "<ButtonCreateReport - Event Handlers>"

    Private Sub ButtonCreateReport_Click _
                    (ByVal sender As System.Object, _
                     ByVal e As System.EventArgs) Handles ButtonCreateReport.Click

        'call method to create report
        modReport.CreateReport()

    End Sub

#End Region '<BuntonCreateReport - Event Handlers>

#Region "<Methods to reset searching>"

    Friend Sub ResetFileSearch()

        ListViewSearchResults.Items.Clear()

        'reset search controls
        TextBoxNameFilter.Text = "[All Names]"
        ComboBoxTypeFilter.Text = "[All Types]"
        TextBoxTypeFilter.Text = "[All Types]"
        TextBoxSearchText.Text = "[Ignore Text]"

        CheckBoxREName.Checked = False
        CheckBoxREType.Checked = False
        CheckBoxREText.Checked = False
        CheckBoxCaseSensitive.Checked = False

        CheckBoxSearchPreviousResults.Checked = False
        ' The results list was just cleared, so there is nothing left to search within.
        CheckBoxSearchPreviousResults.Enabled = False

    End Sub

#End Region '<Methods to reset searching>

#Region "<ListViewSearchResults - Event Handlers>"

    Private Sub ListViewSearchResults_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewSearchResults.DoubleClick
        'Opens the selected file in its associated application, Microstation, Microsoft Word, excel, outlook, notepad etc...
        'Determines the application handler according to windows and opens program.
        Dim fi As System.IO.FileInfo
        Dim lsi As ListViewItem
        ' With nothing selected, SelectedItems(0) throws and the error is shown in the status bar.
        Try

            'get listview item
            lsi = CType(sender, ListView).SelectedItems(0)

            'create path
            fi = New System.IO.FileInfo(ProjectPath & Mid(lsi.SubItems(3).Text, 2) & "\" & _
                                        lsi.SubItems(1).Text & "." & lsi.SubItems(2).Text)

            If fi.Exists Then
                'file exists
                StatusBar1.Text = "External file open for, " & fi.FullName
                ' The status returns to "Ready" only when OpenFileCommand reports success.
                ' Otherwise the "External file open" text stays.
                If OpenFileCommand(fi.FullName) Then
                    StatusBar1.Text = "Ready"
                End If
            Else
                'File does not exist
                StatusBar1.Text = "File does not exist, " & fi.FullName
            End If

        Catch ex As Exception
            StatusBar1.Text = "Error opening file. Reason: " & ex.Message
        End Try

    End Sub

#End Region '<ListViewSearchResults - Event Handlers>

#Region "<ButtonSearch - Event Handlers>"

    Private Sub ButtonSearch_Click _
            (ByVal sender As System.Object, _
              ByVal e As System.EventArgs) Handles ButtonSearch.Click

        Try
            Dim TypeIsAll As Boolean = False

            'disable search button, re-enable after search
            ButtonSearch.Enabled = False

            'check user input for All Types and All Names
            '   if RE used and types not filtered then set filter
            If CheckBoxREType.Checked Then
                ' Tests whichever type control is in use: the free text box in regular expression
                ' mode, otherwise the combo box. The placeholder strings are compared exactly,
                ' which is why Text_Validating and ResetFileSearch write them in this exact form.
                If TextBoxTypeFilter.Text = "[All Types]" Then
                    TypeIsAll = True
                End If
            Else
                If ComboBoxTypeFilter.Text = "[All Types]" Then
                    TypeIsAll = True
                End If
            End If

            'allow user to reconsider all types search request
            If Not TextBoxSearchText.Text = "[Ignore Text]" And TypeIsAll Then
                Dim msg As String = "You may wish to limit your search to text document types only." & vbLf &
                                    "Searching through all file types for text, is time consuming and can" &
                                    vbLf & "generate unpredictable results." & vbLf & vbLf &
                                    "Continue searching for """ &
                                    TextBoxSearchText.Text & """ in all file types anyway?"

                ' Exit Try skips FileSearch but still reaches the line that re-enables the search
                ' button.
                If MsgBox(msg, vbYesNo + vbInformation) = vbNo Then
                    'search all types and text not needed so stop
                    Exit Try
                End If
            End If

            'OK start search
            FileSearch()


        Catch ex As Exception
            MsgBox("Search error. Reason: " & ex.Message)
        End Try
        ' ButtonSearch.Enabled is also the "search in progress" flag read by ButtonReset_Click. It
        ' must be re-enabled here, outside the Try, so it runs on every path, including Exit Try
        ' and errors.
        ButtonSearch.Enabled = True

    End Sub

#End Region '<ButtonSearch - Event Handlers>

#Region "<ButtonReset - Event Handlers>"

    Private Sub ButtonReset_Click _
            (ByVal sender As System.Object, _
             ByVal e As System.EventArgs) Handles ButtonReset.Click

        ' A disabled search button means a search is running, so the click asks for a stop through
        ' StopProcessing instead of clearing the results.
        If ButtonSearch.Enabled Then 'searching not in progress
            ResetFileSearch()
        Else 'enable to reset processing
            StopProcessing = True
        End If

    End Sub

#End Region '<ButtonReset - Event Handlers>

#Region "<CheckBoxREType - Event Handlers>  "

    Private Sub CheckBoxREType_CheckedChanged _
                (ByVal sender As System.Object, _
                 ByVal e As System.EventArgs) Handles CheckBoxREType.CheckedChanged

        If CheckBoxREType.Checked Then
            ' In regular expression mode the combo box is swapped for a free text box, which
            ' starts empty so the old filter text is not taken as a pattern.
            ComboBoxTypeFilter.Visible = False
            TextBoxTypeFilter.Visible = True
            TextBoxTypeFilter.Text = ""
            TextBoxTypeFilter.Focus()
        Else
            ComboBoxTypeFilter.Visible = True
            TextBoxTypeFilter.Visible = False
            ComboBoxTypeFilter.Focus()

        End If

    End Sub

#End Region '<CheckBoxREType - Event Handlers>

#Region "<ButtonRegExpHelp - Event Handlers>"

    Private Sub ButtonRegExpHelp_Click _
            (ByVal sender As System.Object, _
             ByVal e As System.EventArgs) Handles ButtonRegExpHelp.Click
        Try
            fRegExpHelp.Show()

        Catch ex As System.NullReferenceException
            'problem with form probably disposed by user- re create form
            fRegExpHelp = New frmRegularExpressionHelp
            fRegExpHelp.Show()

        Catch ex As ObjectDisposedException
            'form was disposed by user- re create form
            fRegExpHelp = New frmRegularExpressionHelp
            fRegExpHelp.Show()

        Catch ex As Exception
            Dim msg As String = "Plain text matches anywhere in the file name." & vbLf &
                                "Example: UM matches all file names containing UM. " & vbLf & vbLf &
                                "^  Matches the beginning of the file name." & vbLf &
                                "Example: ^RD matches all file names beginning with RD. " & vbLf & vbLf &
                                "$  Matches the end of file name." & vbLf &
                                "Example: 02$ matches all file names ending with 02. "
            MsgBox(msg)

        End Try
    End Sub

#End Region '<ButtonRegExpHelp - Event Handlers>

#Region "<CheckBoxText - Event Handlers>"

    Private Sub TextBoxSearchText_TextChanged _
        (ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles TextBoxSearchText.TextChanged
        'enable/diasable case sensitive and mutiple records depending on the search text

        If Not TextBoxSearchText.Text = "[Ignore Text]" Then
            CheckBoxAllowMultipleRecords.Enabled = True
            CheckBoxCaseSensitive.Enabled = True

        Else
            CheckBoxAllowMultipleRecords.Enabled = False
            CheckBoxCaseSensitive.Enabled = False
            CheckBoxAllowMultipleRecords.Checked = False
            CheckBoxCaseSensitive.Checked = False
            CheckBoxREText.Checked = False
        End If

    End Sub

#End Region  '<CheckBoxText - Event Handlers>

#Region "<CheckBoxRE Name or Text - Event Handlers>"

    Private Sub CheckBoxREName_CheckedChanged _
        (ByVal sender As System.Object, _
         ByVal e As System.EventArgs) Handles CheckBoxREName.CheckedChanged

        ' Clearing the field keeps the placeholder from being taken as a pattern. As a regular
        ' expression, "[All Names]" is a character class that matches any name containing one of
        ' those letters or a space.
        If CheckBoxREName.Checked Then
            TextBoxNameFilter.Text = ""
            TextBoxNameFilter.Focus()
        End If
    End Sub

    Private Sub CheckBoxREText_CheckedChanged _
        (ByVal sender As System.Object, _
         ByVal e As System.EventArgs) Handles CheckBoxREText.CheckedChanged

        ' Cleared for the same reason as the name filter: "[Ignore Text]" would be read as a
        ' character class.
        If CheckBoxREText.Checked Then
            TextBoxSearchText.Text = ""
            TextBoxSearchText.Focus()
        End If
    End Sub

#End Region '<CheckBoxRE Name or Text - Event Handlers>

#Region "<Verbose - Event Handlers>"

    Private Sub MenuItemVerbose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemVerbose.Click

    End Sub


    Private Sub CheckBoxShowAllAttributes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxShowAllAttributes.CheckedChanged
        ListViewAttributeDataAll.Visible = CheckBoxShowAllAttributes.Checked
        ListViewAttributeData.Visible = Not CheckBoxShowAllAttributes.Checked

    End Sub

#End Region

End Class 'frmMain
