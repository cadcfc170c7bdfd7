' Main editor window for a pay item database that is shown through a category tree. At startup, or
' through Open, it reads the merge file with LoadEntityAECMergeDB and then the categories file
' with LoadCategories. After that it enables the search box. Selecting a tree node lists that
' node's pay items. The list view's Tag then points at the same list that the node's Tag holds, so
' removals and the edit dialog change the category's data directly. Search, Save and Save As work
' on module-level state such as frmMain, PayitemDBAECMerge and SearchTextPrompt.
Imports System.IO

Public Class formMain

    Private Sub formMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' Both file names are built from the same settings folder. Nothing is loaded unless both files
    ''' exist, and in that case the search box is not enabled here.
    ''' </summary>
    Private Sub formMain_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim PayItemListAECMergeFilename As String
        Dim PayItemListOOCFilename As String

        Dim FileinfoAECMerge As FileInfo
        Dim FileinfoOOC As FileInfo

        'Store our entity globally
        frmMain = Me

        ' The prompt text is kept in SearchTextPrompt so that TextChanged can tell the placeholder
        ' from real input.
        ToolStripTextBoxPayItemSearch.Text = "Find Pay Item"
        SearchTextPrompt = ToolStripTextBoxPayItemSearch.Text

        'Concat our path together
        PayItemListAECMergeFilename = Path.Combine(Path.Combine(PELTELINSoftwareFolder, My.Settings.PELTELINPayItemFolder), My.Settings.FDOTAECMergeXML)
        PayItemListOOCFilename = Path.Combine(Path.Combine(PELTELINSoftwareFolder, My.Settings.PELTELINPayItemFolder), My.Settings.PELTELINFloridaCategoriesXML)
        FileinfoAECMerge = New FileInfo(PayItemListAECMergeFilename)

        FileinfoOOC = New FileInfo(PayItemListOOCFilename)

        ' If only one of the two files exists, the form opens with no data loaded and the status
        ' bar is left as it was.
        If FileinfoAECMerge.Exists AndAlso FileinfoOOC.Exists Then

            LoadEntityAECMergeDB(PayItemListAECMergeFilename)

            'Quickly make it show it
            frmMain.ToolStripStatusLabel1.Text = "Processing..."

            'Parse categories
            LoadCategories(PayItemListOOCFilename)

            ' The status bar names both source files so the user can see where the data came from.
            frmMain.ToolStripStatusLabel1.Text = "Pay Item Data read from - " & PayItemListAECMergeFilename & " + " & PayItemListOOCFilename
            frmMain.ToolStripTextBoxPayItemSearch.Enabled = True

        End If

    End Sub

    'Only AECMERGE will make a new database, or try to open it
    Private Sub OpenAECMergeDB_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click

        ' Both names start empty so the status text at the end can always be built.
        Dim PayItemListAECFilename As String = ""
        Dim PayItemListOOCFilename As String = ""

        Dim FileinfoOOC As FileInfo

        ' Any exception from the dialogs or loaders is reported with this method's name, and the
        ' rest of the setup is skipped.
        Try

            With OpenFileDialogAECMergeDB
                .InitialDirectory = Path.Combine(PELTELINSoftwareFolder, My.Settings.PELTELINPayItemFolder)
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    PayItemListAECFilename = .FileName
                    LoadEntityAECMergeDB(.FileName)
                Else
                    ' If the user cancels, the data already loaded stays as it is and nothing else
                    ' happens.
                    Exit Sub
                End If

                'Open Categories
                FileinfoOOC = New FileInfo(Path.Combine(New FileInfo(.FileName).DirectoryName, My.Settings.PELTELINFloridaCategoriesXML))
            End With

            ' The categories file is first looked for in the folder of the chosen merge file. The
            ' user is asked for it only if it is not found there.
            If FileinfoOOC.Exists Then
                PayItemListOOCFilename = FileinfoOOC.FullName

                'Quickly make it show it
                frmMain.ToolStripStatusLabel1.Text = "Processing..."

                'Parse categories
                LoadCategories(FileinfoOOC.FullName)
            Else
                ' The fallback dialog is pre-filled with the expected categories file name.
                With OpenFileDialogFloridaCategories
                    .InitialDirectory = Path.Combine(PELTELINSoftwareFolder, My.Settings.PELTELINPayItemFolder)
                    .FileName = My.Settings.PELTELINFloridaCategoriesXML
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then

                        'Quickly make it show it
                        frmMain.ToolStripStatusLabel1.Text = "Processing..."
                        PayItemListOOCFilename = .FileName
                        LoadCategories(.FileName)
                    Else
                        MsgBox("You must open Florida Categories database to continue processing.")
                        ' The merge database has already been loaded at this point, but search
                        ' stays off and its autocomplete source is not set.
                        Exit Sub
                    End If
                End With

            End If

            frmMain.ToolStripTextBoxPayItemSearch.Enabled = True
            ' The autocomplete list is attached only on this path, not during form load.
            frmMain.ToolStripTextBoxPayItemSearch.AutoCompleteCustomSource = PayitemsAutoCompleteAEC
            frmMain.ToolStripStatusLabel1.Text = "Pay Item Data read from - " & PayItemListAECFilename & " + " & PayItemListOOCFilename

        Catch ex As Exception
            MsgBox("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    Private Sub TreeViewFloridaCategories_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeViewFloridaCategories.AfterSelect

        UpdatePayItemListviewAEC()

    End Sub

    ''' <summary>
    ''' Rebuilds the pay item list view from the list stored in the selected tree node's Tag. It
    ''' also numbers each item's Index by its position in that list.
    ''' </summary>
    Private Sub UpdatePayItemListviewAEC(Optional Update As Boolean = False)

        Dim TreeNode As TreeNode
        Dim PayItemList As List(Of AECPayItems.PayItem)
        Dim PayItemCount As Integer = 0

        TreeNode = TreeViewFloridaCategories.SelectedNode

        ListViewPayItemsAEC.Items.Clear()
        ' Clearing the Tag means the list view never keeps a reference to the previous node's list
        ' when the new selection has no data.
        ListViewPayItemsAEC.Tag = Nothing

        If TreeNode Is Nothing OrElse TreeNode.Tag Is Nothing Then
            Exit Sub
        End If

        ' A Tag that is not a pay item list gives no rows.
        PayItemList = TryCast(TreeNode.Tag, List(Of AECPayItems.PayItem))

        If PayItemList IsNot Nothing Then
            For Each PayItem As AECPayItems.PayItem In PayItemList
                If PayItem IsNot Nothing Then
                    With ListViewPayItemsAEC.Items.Add(PayItem.PayItemID.ID)
                        .SubItems.Add(PayItem.PayItemDescription)
                        .SubItems.Add(PayItem.GroupId)
                        .SubItems.Add(PayItem.SpecBookVersion)
                        .SubItems.Add(PayItem.ComputeMethod)
                        .SubItems.Add(PayItem.ComputeMethodDescription)
                        'Store this so we can edit it
                        PayItem.Index = CStr(PayItemCount)
                        .Tag = PayItem

                    End With
                End If
                PayItemCount += 1
            Next
        End If
        'Transfer processing to the listview
        ListViewPayItemsAEC.Tag = TreeNode.Tag

    End Sub

    ''' <summary>
    ''' The menu is cancelled when there is no tree or no node selected. Remove is enabled only when
    ''' at least one row is selected.
    ''' </summary>
    Private Sub ContextMenuStripListviewPayitemsAEC_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripListviewPayitemsAEC.Opening
        If TreeViewFloridaCategories.Nodes.Count < 1 OrElse TreeViewFloridaCategories.SelectedNode Is Nothing Then
            e.Cancel = True
        End If
        If ListViewPayItemsAEC.SelectedItems.Count < 1 Then
            ToolStripMenuItemRemoveAEC.Enabled = False
        Else
            ToolStripMenuItemRemoveAEC.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The edit dialog receives the list view itself. The list is rebuilt only when the dialog
    ''' returns OK.
    ''' </summary>
    Private Sub ToolStripMenuItemEditAddAEC_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemEditAddAEC.Click
        Dim PayItems As ListView = ListViewPayItemsAEC
        Dim frmEditAddAEC As New formEditAddAEC(PayItems)

        ListViewPayItemsAEC = PayItems
        If frmEditAddAEC.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            UpdatePayItemListviewAEC(True)
        End If
    End Sub

    ''' <summary>
    ''' Each selected item's pay item is removed from the list in the list view's Tag. That is the
    ''' same list the category node holds, so the category loses the item too.
    ''' </summary>
    Private Sub ToolStripMenuItemRemoveAEC_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemRemoveAEC.Click
        Dim SelectIndex As Integer

        'Save Select index
        SelectIndex = ListViewPayItemsAEC.TopItem.Index

        For Each ListViewItem As ListViewItem In ListViewPayItemsAEC.SelectedItems
            Dim PayItem As AECPayItems.PayItem

            PayItem = TryCast(ListViewItem.Tag, AECPayItems.PayItem)

            'The database is there in tag
            TryCast(ListViewPayItemsAEC.Tag, List(Of AECPayItems.PayItem)).Remove(PayItem)
        Next


        UpdatePayItemListviewAEC(True)

        ' The scroll happens only if the old position still exists. For example, with a top index
        ' of 10 and only 8 rows left, the view is not scrolled.
        If SelectIndex < ListViewPayItemsAEC.Items.Count Then
            ListViewPayItemsAEC.EnsureVisible(SelectIndex)
        End If

    End Sub

    ''' <summary>
    ''' Finds the category node that holds the typed pay item and selects it. Setting SelectedNode
    ''' to a different node raises AfterSelect, which refills the list view, and the loop then
    ''' selects rows whose ID text matches the search text exactly.
    ''' </summary>
    Private Sub Search()
        Try
            Dim treeNode As TreeNode = AECPayItems.SearchForPayItem(ToolStripTextBoxPayItemSearch.Text)
            If treeNode IsNot Nothing Then
                'Find the corresponding index in listview
                treeNode.EnsureVisible()
                treeNode.TreeView.SelectedNode = treeNode

                For Each listviewItem As ListViewItem In ListViewPayItemsAEC.Items
                    If listviewItem.Text = ToolStripTextBoxPayItemSearch.Text Then
                        'No guarantee that it will be selected
                        listviewItem.EnsureVisible()
                        'In detail mode it is ok to select subitem
                        listviewItem.Selected = True
                        'So the listview will highlight
                        listviewItem.ListView.Select()
                    End If
                Next
                ' The status bar shows "Ready" once a node is found, even if no row matched the
                ' text.
                ToolStripStatusLabel1.Text = "Ready"
            Else
                ToolStripStatusLabel1.Text = "Pay item not found."
            End If
        Catch ex As Exception
            ToolStripStatusLabel1.Text = "Search failed."
            MsgBox("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripMenuItemSearch_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSearch.Click
        Search()
    End Sub

    Private Sub ToolStripTextBoxPayItemSearch_KeyUp(sender As Object, e As KeyEventArgs) Handles ToolStripTextBoxPayItemSearch.KeyUp
        If e.KeyCode = Keys.Enter Then
            ' Pressing Enter in the search box runs the same search as the menu item.
            Search()
        End If
    End Sub

    Private Sub ToolStripTextBoxPayItemSearch_Leave(sender As Object, e As EventArgs) Handles ToolStripTextBoxPayItemSearch.Leave
        ' Leaving the box also searches, so tabbing away runs a search even when the box still
        ' shows the prompt text.
        Search()
    End Sub

    Private Sub ToolStripTextBoxPayItemSearch_MouseDown(sender As Object, e As MouseEventArgs) Handles ToolStripTextBoxPayItemSearch.MouseDown
        ' Selecting all the text makes typing replace the prompt or the previous search.
        ToolStripTextBoxPayItemSearch.SelectAll()
    End Sub

    Private Sub ToolStripTextBoxPayItemSearch_TextChanged(sender As Object, e As EventArgs) Handles ToolStripTextBoxPayItemSearch.TextChanged
        'Only if it has been entered
        If SearchTextPrompt = "" OrElse _
            ToolStripTextBoxPayItemSearch.Text = SearchTextPrompt OrElse _
            ToolStripTextBoxPayItemSearch.Text = "" Then
            ' For example, when the text is still "Find Pay Item" or is blank, the Search menu
            ' item stays disabled.
            ToolStripMenuItemSearch.Enabled = False
        Else
            ToolStripMenuItemSearch.Enabled = True
        End If
    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
        ' Saving needs a loaded database. The success message names the database's own Filename.
        If PayitemDBAECMerge IsNot Nothing Then
            If SaveDatabase("") Then
                ToolStripStatusLabel1.Text = "Pay Item Data saved to - " & PayitemDBAECMerge.Filename
            Else
                ToolStripStatusLabel1.Text = "Failed to save data."
            End If
        Else
            ToolStripStatusLabel1.Text = "Nothing to save data."
        End If

    End Sub

    'Save as another database
    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        If PayitemDBAECMerge IsNot Nothing Then
            With SaveFileDialogAEC
                ' If the dialog is cancelled, nothing is saved and the status text is left
                ' unchanged.
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    If SaveDatabase(.FileName) Then
                        ToolStripStatusLabel1.Text = "Pay Item Data saved to - " & .FileName
                    Else
                        ToolStripStatusLabel1.Text = "Failed to save data."
                    End If
                End If
            End With
        Else
            ToolStripStatusLabel1.Text = "Nothing to save data."
        End If

    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click

        ' The About box is shown modally and blocks the main window until it closes.
        Dim formAbout As New formAbout
        formAbout.ShowDialog()

    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Closing goes through the FormClosing handler before the window shuts.
        Me.Close()
    End Sub
End Class
