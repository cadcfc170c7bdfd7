' Edits a pay item database held in the shared PayitemDBEntityManager. A database is loaded at
' startup from a path stored in user settings, or later from the Open dialog or the recent-files
' menu, and each load turns on the search box and gives it the PayitemsAutoCompleteEMX list.
' Selecting a category node fills the pay item list view from the category in the node's Tag, and
' the list view's Tag keeps that same category so that add and remove can change it. After an
' edit, the list is written back into the node's category and then the view is rebuilt. Saving
' writes to the current file or to a chosen one, and closing the form asks to save when the
' manager reports changes.
Imports System.ComponentModel
Imports System.IO
Imports PayitemNormalizeCore

Public Class formMain
    ''' <summary>
    ''' SaveSHA runs before Modified is checked. The user is asked only when Modified is true, and
    ''' Write("") is the same call the Save menu uses, with the result reported against Filename.
    ''' </summary>
    Private Sub formMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not PayitemDBEntityManager Is Nothing Then
            PayitemDBEntityManager.SaveSHA()
            If PayitemDBEntityManager.Modified Then
                If MsgBox("Pay Item Database, " & PayitemDBEntityManager.Filename & " modified. Save Changes?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    If PayitemDBEntityManager.Write("") Then
                        MsgBox("Pay Item Data saved to - " & PayitemDBEntityManager.Filename)
                    Else
                        MsgBox("Failed to save data.", MsgBoxStyle.Exclamation)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub formMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Filename = ""
        ' Other handlers set controls through frmMain rather than Me, so it must be assigned
        ' before any database is loaded.
        frmMain = Me

        ToolStripTextBoxPayItemSearch.Text = "Find Pay Item"
        ' The prompt text is stored so the TextChanged handler can treat it as "no query" and keep
        ' Search disabled.
        SearchTextPrompt = ToolStripTextBoxPayItemSearch.Text
        ' If the stored path is empty or the file no longer exists, nothing is loaded and the
        ' search box is left as it was.
        Filename = Trim(GetSetting("ZalroRa", "Database", "Custom", ""))
        If File.Exists(Filename) Then
            LoadEntityManagerDB(Filename)
            frmMain.ToolStripTextBoxPayItemSearch.Enabled = True
            frmMain.ToolStripTextBoxPayItemSearch.AutoCompleteCustomSource = PayitemsAutoCompleteEMX
            frmMain.ToolStripStatusLabel1.Text = "Pay Item Data read from - " & PayitemDBEntityManager.Filename

        End If
    End Sub

    Private Sub OpenEntityManagerDB_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        With OpenFileDialogEntityManagerDB
            .InitialDirectory = PELTELINProjectsFolder
            If .ShowDialog = DialogResult.OK Then
                LoadEntityManagerDB(.FileName)

                frmMain.ToolStripTextBoxPayItemSearch.Enabled = True
                frmMain.ToolStripTextBoxPayItemSearch.AutoCompleteCustomSource = PayitemsAutoCompleteEMX
                frmMain.ToolStripStatusLabel1.Text = "Pay Item Data read from - " & PayitemDBEntityManager.Filename
            End If
        End With
    End Sub

    Private Sub TreeViewCategories_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeViewCategories.AfterSelect
        UpdatePayItemListviewEMX()
    End Sub

    ''' <summary>
    ''' With Update set, the selected node's PayItemCategory is first emptied and refilled from the
    ''' category held in the list view's Tag, and then the rows are rebuilt. Index counts every
    ''' slot, including Nothing entries, so Item.Index is the position in PayItemList, not the row
    ''' number. For example, [A, Nothing, B] gives A "0" and B "2", while B is the second row.
    ''' </summary>
    Private Sub UpdatePayItemListviewEMX(Optional Update As Boolean = False)
        Dim TreeNode = TreeViewCategories.SelectedNode
        Dim LI As ListViewItem
        Dim Index As Int32

        If Update Then
            ' The write-back depends on the list view's Tag still holding the category from the
            ' last rebuild, which the add dialog or the removal has changed in place.
            With TryCast(TreeNode.Tag, category).PayItemCategory
                .PayItems = Nothing
                Dim ListPayItems = TryCast(ListViewPayItemsEMX.Tag, category).PayItemList
                If ListPayItems IsNot Nothing Then
                    For Each PayItem In ListPayItems
                        .AddPayItem(PayItem)
                    Next
                End If

            End With
        End If
        ' The Tag is cleared and set again only when the node has a category, so an empty
        ' selection leaves the view with no category.
        ListViewPayItemsEMX.Items.Clear()
        ListViewPayItemsEMX.Tag = Nothing

        Index = 0
        If Not TreeNode Is Nothing Then
            If Not TreeNode.Tag Is Nothing Then
                With TryCast(TreeNode.Tag, category)
                    If Not .PayItemList Is Nothing AndAlso Not .PayItemList Is Nothing Then
                        For Each Item In .PayItemList
                            If Not Item Is Nothing Then
                                LI = New ListViewItem(Item.ea.PayItem, Item.ImageIndex)
                                LI.SubItems.Add(Item.ea.Description)
                                LI.SubItems.Add(Item.ea.Layer)
                                LI.SubItems.Add(Item.ea.Block)
                                LI.SubItems.Add(Item.ea.BlockLibrary)
                                LI.SubItems.Add(Item.ea.ComputeMethod)
                                ' Each row is stored on its item so that Search can later scroll
                                ' to the row and select it.
                                Item.ea.ListViewItemOriginal = LI
                                Item.Index = CStr(Index)
                                LI.Tag = Item
                                ListViewPayItemsEMX.Items.Add(LI)
                            End If
                            Index += 1
                        Next
                    End If
                End With
                ListViewPayItemsEMX.Tag = TreeNode.Tag
            End If
        End If
    End Sub


    Private Sub ContextMenuStripListviewPayitems_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripListviewPayitemsEMX.Opening
        ' Without a selected node the list view has no category to add to or remove from, so the
        ' menu is not shown.
        If TreeViewCategories.Nodes.Count < 1 OrElse TreeViewCategories.SelectedNode Is Nothing Then
            e.Cancel = True
        End If

        If ListViewPayItemsEMX.SelectedItems.Count < 1 Then
            ToolStripMenuItemRemoveEMX.Enabled = False
        Else
            ToolStripMenuItemRemoveEMX.Enabled = True
        End If
    End Sub

    Private Sub ToolStripMenuItemEditAdd_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemEditAddEMX.Click
        ' The dialog gets the list view itself. On OK its changes are written back and the rows
        ' are rebuilt; on Cancel nothing is touched.
        Dim Dlg As New formEditAdd(ListViewPayItemsEMX)
        If Dlg.ShowDialog(Me) = DialogResult.OK Then
            UpdatePayItemListviewEMX(Update:=True)
        End If
    End Sub

    Private Sub ToolStripMenuItemRemove_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemRemoveEMX.Click
        ' The top row index is kept so the scroll position can be restored after the rebuild. It
        ' is reapplied only if it is still in range; for example, a top index of 40 with 35 rows
        ' left is skipped.
        Dim TopItem As Int32 = ListViewPayItemsEMX.TopItem.Index

        ' Each row's Tag holds the pay item, which is removed from the category list by reference.
        ' The rows themselves stay unchanged until the rebuild below.
        For Each SelectedItem As ListViewItem In ListViewPayItemsEMX.SelectedItems
            Dim PayItem As PayitemCategory.PayItem = TryCast(SelectedItem.Tag, PayitemCategory.PayItem)
            Dim ListCategory As category = TryCast(ListViewPayItemsEMX.Tag, category)
            With ListCategory.PayItemList
                .Remove(PayItem)
            End With
        Next
        UpdatePayItemListviewEMX(Update:=True)

        If TopItem < ListViewPayItemsEMX.Items.Count Then
            ListViewPayItemsEMX.EnsureVisible(TopItem)
        End If
    End Sub

    Private Sub Search()
        ' Selecting the found node raises AfterSelect, which rebuilds the list. This way
        ' ListViewItemOriginal points at the fresh rows before they are selected, and every item
        ' whose code equals the search text is selected.
        Dim FoundTreeNode = PayitemCategory.SearchForPayItem(ToolStripTextBoxPayItemSearch.Text)
        If FoundTreeNode IsNot Nothing Then
            FoundTreeNode.EnsureVisible()
            FoundTreeNode.TreeView.SelectedNode = FoundTreeNode
            Dim FoundCategory = TryCast(FoundTreeNode.Tag, category)
            If FoundCategory IsNot Nothing AndAlso FoundCategory.PayItemList IsNot Nothing Then
                For Each PayItem In FoundCategory.PayItemList
                    If PayItem IsNot Nothing AndAlso PayItem.ea.PayItem = ToolStripTextBoxPayItemSearch.Text Then
                        Dim LI = PayItem.ea.ListViewItemOriginal
                        LI.EnsureVisible()
                        LI.Selected = True
                        LI.ListView.Select()
                    End If
                Next
            End If
            ' "Ready" is shown once the node is found, even if no row in its list matched.
            ToolStripStatusLabel1.Text = "Ready"
        Else
            ToolStripStatusLabel1.Text = "Pay Item not found."
        End If
    End Sub

    Private Sub ToolStripMenuItemSearch_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSearch.Click
        Search()
    End Sub

    Private Sub ToolStripTextBoxPayItemSearch_KeyUp(sender As Object, e As KeyEventArgs) Handles ToolStripTextBoxPayItemSearch.KeyUp
        If e.KeyCode = Keys.Enter Then
            Call Search()
        End If
    End Sub

    ''' <summary>
    ''' Leaving the box also runs a search, so tabbing or clicking away acts like pressing Enter.
    ''' </summary>
    Private Sub ToolStripTextBoxPayItemSearch_Leave(sender As Object, e As EventArgs) Handles ToolStripTextBoxPayItemSearch.Leave
        Call Search()
    End Sub

    Private Sub ToolStripTextBoxPayItemSearch_MouseDown(sender As Object, e As MouseEventArgs) Handles ToolStripTextBoxPayItemSearch.MouseDown
        ToolStripTextBoxPayItemSearch.SelectAll()
    End Sub

    Private Sub ToolStripTextBoxPayItemSearch_TextChanged(sender As Object, e As EventArgs) Handles ToolStripTextBoxPayItemSearch.TextChanged
        ' Search is enabled only for text that is neither empty nor the prompt. "Find Pay Item"
        ' and "" disable it, while "ABC" enables it.
        If Not (SearchTextPrompt <> "" AndAlso ToolStripTextBoxPayItemSearch.Text <> SearchTextPrompt) OrElse ToolStripTextBoxPayItemSearch.Text = "" Then
            ToolStripMenuItemSearch.Enabled = False
        Else
            ToolStripMenuItemSearch.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' These fields hold the recent-file menu entries. They are declared WithEvents so
    ''' FileOpenEventHander receives their clicks, and they are reassigned each time the File menu
    ''' opens.
    ''' </summary>
    Friend WithEvents tsi1 As System.Windows.Forms.ToolStripItem
    Friend WithEvents tsi2 As System.Windows.Forms.ToolStripItem
    Friend WithEvents tsi3 As System.Windows.Forms.ToolStripItem
    Friend WithEvents tsi4 As System.Windows.Forms.ToolStripItem
    Friend WithEvents tsi5 As System.Windows.Forms.ToolStripItem
    ''' <summary>
    ''' The recent-files submenu is rebuilt from settings File1 to File5 under ZalroRaAppName. Empty
    ''' paths, missing files and repeated paths are skipped, with repeats compared in lower case.
    ''' For example, if File3 differs from File1 only in case, only File1 is shown.
    ''' </summary>
    Private Sub ToolStripDropDownButtonFile_DropDownOpening(sender As Object, e As EventArgs) Handles FileToolStripMenuItem.DropDownOpening
        Dim Dir = ""
        Dim Files = New List(Of String)
        With ToolStripMenuItemRecentFiles
            .DropDownItems.Clear()
            Dir = Trim(GetSetting(ZalroRaAppName, "Files", "File1", ""))
            If Dir <> "" AndAlso New FileInfo(Dir).Exists Then
                tsi1 = .DropDownItems.Add(Dir)
                Files.Add(Dir.ToLower)
            End If
            Dir = Trim(GetSetting(ZalroRaAppName, "Files", "File2", ""))
            If Dir <> "" AndAlso New FileInfo(Dir).Exists Then
                If Not Files.Contains(Dir.ToLower) Then
                    tsi2 = .DropDownItems.Add(Dir)
                    Files.Add(Dir.ToLower)
                End If
            End If
            Dir = Trim(GetSetting(ZalroRaAppName, "Files", "File3", ""))
            If Dir <> "" AndAlso New FileInfo(Dir).Exists Then
                If Not Files.Contains(Dir.ToLower) Then
                    tsi3 = .DropDownItems.Add(Dir)
                    Files.Add(Dir.ToLower)
                End If
            End If
            Dir = Trim(GetSetting(ZalroRaAppName, "Files", "File4", ""))
            If Dir <> "" AndAlso New FileInfo(Dir).Exists Then
                If Not Files.Contains(Dir.ToLower) Then
                    tsi4 = .DropDownItems.Add(Dir)
                    Files.Add(Dir.ToLower)
                End If
            End If
            Dir = Trim(GetSetting(ZalroRaAppName, "Files", "File5", ""))
            If Dir <> "" AndAlso New FileInfo(Dir).Exists Then
                If Not Files.Contains(Dir.ToLower) Then
                    tsi5 = .DropDownItems.Add(Dir)
                    Files.Add(Dir.ToLower)
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' The clicked entry's text is the full path, so it is passed straight to the loader.
    ''' </summary>
    Public Sub FileOpenEventHander(ByVal sender As Object, ByVal e As EventArgs) Handles tsi1.Click, tsi2.Click, tsi3.Click, tsi4.Click, tsi5.Click
        Dim MenuItem As ToolStripItem = CType(sender, ToolStripItem)
        LoadEntityManagerDB(MenuItem.Text)
        frmMain.ToolStripTextBoxPayItemSearch.Enabled = True
        frmMain.ToolStripTextBoxPayItemSearch.AutoCompleteCustomSource = PayitemsAutoCompleteEMX
        frmMain.ToolStripStatusLabel1.Text = "Pay Item Data read from - " & PayitemDBEntityManager.Filename
    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
        If Not PayitemDBEntityManager Is Nothing Then
            ' SaveSHA is called only after a successful write, so a failed save leaves it
            ' uncalled.
            If PayitemDBEntityManager.Write("") Then
                PayitemDBEntityManager.SaveSHA()
                ToolStripStatusLabel1.Text = "Pay Item Data saved to - " & PayitemDBEntityManager.Filename
            Else
                ToolStripStatusLabel1.Text = "Failed to save data."
            End If
        Else
            ToolStripStatusLabel1.Text = "Nothing to save data."
        End If
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        If Not PayitemDBEntityManager Is Nothing Then
            With SaveFileDialogEMX
                If .ShowDialog = DialogResult.OK Then
                    ' The status shows the chosen file name. Unlike Save, no SaveSHA call follows
                    ' the write.
                    If PayitemDBEntityManager.Write(.FileName) Then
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
        Dim Dialog As New formAbout
        Dialog.ShowDialog()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        ' Close raises FormClosing, so exiting from the menu still goes through the save prompt.
        Close()
    End Sub
End Class
