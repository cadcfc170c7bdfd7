Imports System.IO
Imports PayItemEMXEditorCore
Imports Xunit

''' <summary>
''' The EMX editor's jobs through its own form handlers, run by TempHomeRun in a child process
''' whose HOME (and so the registry Mono keeps there) is a temporary folder.
''' </summary>
Public Class EMXEditorJobs

    Private Shared Function Tree(frm As formMain) As TreeView
        Return Member(Of TreeView)(frm, "TreeViewCategories")
    End Function

    Private Shared Function List(frm As formMain) As ListView
        Return Member(Of ListView)(frm, "ListViewPayItemsEMX")
    End Function

    Private Shared Function Status(frm As formMain) As String
        Return Member(Of ToolStripStatusLabel)(frm, "ToolStripStatusLabel1").Text
    End Function

    ''' <summary>
    ''' Texts of the list's first column, in display order, which are the pay item ids.
    ''' </summary>
    Private Shared Function Rows(frm As formMain) As String()
        Return List(frm).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
    End Function

    Private Shared Function OpenOn(database As String) As formMain
        ' The path must be written before the form is created, because the form reads this setting
        ' while loading.
        SaveSetting("ZalroRa", "Database", "Custom", database)
        Return OpenMain()
    End Function

    ''' <summary>
    ''' The module-level database the last loaded form filled; every form in the process shares it.
    ''' </summary>
    Private Shared Function Database() As PayitemCategory
        Return ModuleValue(Of PayitemCategory)("moduleMain", "PayitemDBEntityManager")
    End Function

    ''' <summary>
    ''' Closes the editor; an unsaved change would raise the save prompt, which is answered No.
    ''' </summary>
    Private Shared Sub CloseDiscarding(frm As formMain)
        ' A test may already have closed the form, for example through Exit.
        If frm.IsDisposed Then Return
        ' The timer is armed before Close so it is ticking inside the modal prompt's message loop;
        ' Using stops it afterwards, so it cannot answer a later box.
        Using answer As Timer = AnswerMessageBox("No")
            frm.Close()
        End Using
    End Sub

    <ChildFact>
    Public Sub Load_OpensTheDatabaseNamedInTheRegistry()
        ' Each test works on its own copy, so saved edits never reach another test.
        Dim db As String = SampleCopy()
        Dim frm As formMain = OpenOn(db)
        Try
            Assert.Equal("Pay Items DB Editor [EMX] - " & db, frm.Text)
            Assert.Equal("Pay Item Data read from - " & db, Status(frm))
            Assert.Equal({"Roadway", "Drainage"}, Tree(frm).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
            Assert.Equal({"Earthwork", "Base"}, Tree(frm).Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
            Assert.True(Member(Of ToolStripTextBox)(frm, "ToolStripTextBoxPayItemSearch").Enabled)
            ' Load records the full path in the first recent-files slot, even when the setting
            ' held it in another form.
            Assert.Equal(New FileInfo(db).FullName, GetSetting("ZalroRa", "Files", "File1", ""))
        Finally
            CloseDiscarding(frm)
        End Try
        ' A name that is not a file loads nothing.
        frm = OpenOn(db & ".missing")
        Try
            Assert.Equal(0, Tree(frm).Nodes.Count)
            Assert.False(Member(Of ToolStripTextBox)(frm, "ToolStripTextBoxPayItemSearch").Enabled)
            ' Reopening the file from the recent-files menu enables the search as Load does.
            Invoke(frm, "ToolStripDropDownButtonFile_DropDownOpening", Member(Of ToolStripMenuItem)(frm, "FileToolStripMenuItem"), EventArgs.Empty)
            Member(Of ToolStripMenuItem)(frm, "ToolStripMenuItemRecentFiles").DropDownItems(0).PerformClick()
            Assert.True(Member(Of ToolStripTextBox)(frm, "ToolStripTextBoxPayItemSearch").Enabled)
            ' The status shows the full path because the recent entry stored it that way.
            Assert.Equal("Pay Item Data read from - " & New FileInfo(db).FullName, Status(frm))
        Finally
            CloseDiscarding(frm)
        End Try
        ' A database without categories opens with an empty tree.
        Dim empty As String = db & ".empty.xml"
        ' A root element with no child categories.
        File.WriteAllText(empty, "<?xml version=""1.0""?><PayitemDatabase Title=""Empty"" />")
        frm = OpenOn(empty)
        Try
            Assert.Equal(0, Tree(frm).Nodes.Count)
            Assert.Equal("Pay Item Data read from - " & empty, Status(frm))
        Finally
            CloseDiscarding(frm)
        End Try
    End Sub

    <ChildFact>
    Public Sub Open_KeepsRecentFiles_AndReopensFromTheMenu()
        Dim first As String = SampleCopy()
        Dim second As String = SampleCopy()
        ' All five recent slots are emptied, so the menu lists only files this test opens.
        For i As Integer = 1 To 5
            SaveSetting("ZalroRa", "Files", "File" & i, "")
        Next
        Dim frm As formMain = OpenOn(first)
        Try
            ' What Open does once its file dialog has answered.
            ModuleCall("moduleMain", "LoadEntityManagerDB", second)
            ' The newest file goes to File1 and the earlier one moves down to File2.
            Assert.Equal(second, GetSetting("ZalroRa", "Files", "File1", ""))
            Assert.Equal(first, GetSetting("ZalroRa", "Files", "File2", ""))
            SaveSetting("ZalroRa", "Files", "File3", first & ".gone")

            Dim fileMenu = Member(Of ToolStripMenuItem)(frm, "FileToolStripMenuItem")
            Invoke(frm, "ToolStripDropDownButtonFile_DropDownOpening", fileMenu, EventArgs.Empty)
            Dim recent = Member(Of ToolStripMenuItem)(frm, "ToolStripMenuItemRecentFiles").DropDownItems
            Assert.Equal({second, first}, recent.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)

            ' Reopening the older file moves it back to File1, so the two slots swap again.
            recent(1).PerformClick()
            Assert.Equal("Pay Items DB Editor [EMX] - " & first, frm.Text)
            Assert.Equal(first, GetSetting("ZalroRa", "Files", "File1", ""))
            Assert.Equal(second, GetSetting("ZalroRa", "Files", "File2", ""))
        Finally
            CloseDiscarding(frm)
        End Try
    End Sub

    <ChildFact>
    Public Sub TreeSelect_ListsItems_AndSearchSelectsTheMatch()
        Dim frm As formMain = OpenOn(SampleCopy())
        Try
            ' Setting SelectedNode runs the tree's selection handler, which fills the list.
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Drainage")
            Assert.Equal({"0425  1521", "0430175124"}, Rows(frm))
            ' The fifth column of a row holds its drawing file name.
            Assert.Equal("Drainage.dwg", List(frm).Items(0).SubItems(4).Text)

            Dim box = Member(Of ToolStripTextBox)(frm, "ToolStripTextBoxPayItemSearch")
            box.Text = "0285709"
            ' The match lies in another category, so search moves the tree selection to Base and
            ' selects the matching row.
            Invoke(frm, "Search")
            Assert.Equal("Base", Tree(frm).SelectedNode.Text)
            Assert.Equal("0285709", List(frm).SelectedItems(0).Text)
            Assert.Equal("Ready", Status(frm))
            box.Text = "999-9"
            Invoke(frm, "Search")
            Assert.Equal("Pay Item not found.", Status(frm))
        Finally
            CloseDiscarding(frm)
        End Try
    End Sub

    <ChildFact>
    Public Sub EditAdd_EditsTheItem_AndSaveWritesIt()
        Dim db As String = SampleCopy()
        Dim frm As formMain = OpenOn(db)
        Try
            ' Selecting a row before the dialog opens makes the dialog edit that item, so its add
            ' box is unchecked.
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Earthwork")
            List(frm).Items(0).Selected = True
            ' Armed before the click because the dialog is modal: Click returns only after the
            ' dialog closes, and the timer ticks inside the dialog's message loop.
            WhenShown(Of formEditAdd)(
                Sub(dlg)
                    Assert.Equal("0120  1", Member(Of TextBox)(dlg, "TextBoxPayItemID").Text)
                    Assert.False(Member(Of CheckBox)(dlg, "CheckBoxAddPayItem").Checked)
                    Member(Of TextBox)(dlg, "TextBoxDescription").Text = "REGULAR EXCAVATION, ROADWAY"
                    Member(Of TextBox)(dlg, "TextBoxQuantityFactor").Text = "1.5"
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                End Sub)
            Click(frm, "ToolStripMenuItemEditAdd_Click")
            Assert.Equal("REGULAR EXCAVATION, ROADWAY", List(frm).Items(0).SubItems(1).Text)
            ' The list was written back into the database's category.
            Dim earthwork As PayitemCategory = Database().Categories(0).Categories(0)
            Assert.Equal("1.5", earthwork.PayItems(0).ea.QuantityFactor)

            Click(frm, "SaveToolStripMenuItem_Click")
            Assert.Equal("Pay Item Data saved to - " & db, Status(frm))
            Assert.Contains("REGULAR EXCAVATION, ROADWAY", File.ReadAllText(db))
            ' Save As writes the same data to the chosen file.
            Dim other As String = db & ".copy.xml"
            ' Write is called directly in place of the Save As dialog and reports success as True.
            Assert.True(Database().Write(other))
            ' Reading the copy back confirms the written file round-trips.
            Dim back As PayitemCategory = New PayitemCategory().Read(other)
            Assert.Equal("REGULAR EXCAVATION, ROADWAY", back.Categories(0).Categories(0).PayItems(0).ea.Description)
        Finally
            CloseDiscarding(frm)
        End Try
    End Sub

    <ChildFact>
    Public Sub EditAdd_AddsANewItem_AndQfAdhocSetsTheFactor()
        Dim frm As formMain = OpenOn(SampleCopy())
        Try
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Drainage")
            ' Status texts are gathered inside the dialog and checked after the modal call
            ' returns.
            Dim status As New List(Of String)
            WhenShown(Of formEditAdd)(
                Sub(dlg)
                    ' No row selected: a new item, starting from placeholders.
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                    status.Add(Member(Of Label)(dlg, "LabelStatus").Text)
                    ' Typing an id that does not exist yet checks the add box.
                    Member(Of TextBox)(dlg, "TextBoxPayItemID").Text = "430-175-136"
                    Assert.True(Member(Of CheckBox)(dlg, "CheckBoxAddPayItem").Checked)
                    Member(Of TextBox)(dlg, "TextBoxDescription").Text = "PIPE CULV, 36"""
                    Member(Of ComboBox)(dlg, "ComboBoxComputeMethod").Text = "LF=length"
                    Member(Of TextBox)(dlg, "TextBoxQuantityFactor").Text = "0.5"
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                    status.Add(Member(Of Label)(dlg, "LabelStatus").Text)
                    Member(Of TextBox)(dlg, "TextBoxQuantityFactor").Text = "1"
                    Member(Of DataGridView)(dlg, "DataGridViewAdhocs").Rows.Add("qf", "Quantity", "0", "3")
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                End Sub)
            Click(frm, "ToolStripMenuItemEditAdd_Click")
            Assert.Equal({"Must enter valid pay item.", "Value must be greater than zero."}, status.ToArray)
            ' The new item is listed with its id in the stored form, "430-175-136" becoming
            ' "0430175136", after the two existing rows.
            Assert.Equal({"0425  1521", "0430175124", "0430175136"}, Rows(frm))
            Dim added = CType(List(frm).Items(2).Tag, PayitemCategory.PayItem)
            Assert.Equal("3", added.ea.QuantityFactor)
            ' An adhoc besides the units one and a compute method give the adhoc-and-compute icon.
            Assert.Equal(5, added.ImageIndex)
        Finally
            CloseDiscarding(frm)
        End Try
    End Sub

    <ChildFact>
    Public Sub EditAdd_AdhocGrid_InsertDeleteCopyPaste()
        Dim frm As formMain = OpenOn(SampleCopy())
        Try
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Base")
            List(frm).Items(0).Selected = True
            Dim seen As New List(Of String())
            WhenShown(Of formEditAdd)(
                Sub(dlg)
                    Dim grid = Member(Of DataGridView)(dlg, "DataGridViewAdhocs")
                    ' The grid's empty new row is skipped, and a first cell that is not a string
                    ' shows as "?" plus its type name, so an inserted copy is still counted.
                    Dim names = Function() grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) If(TypeOf r.Cells(0).Value Is String, CStr(r.Cells(0).Value), "?" & r.Cells(0).Value.GetType().Name)).ToArray
                    seen.Add(names())
                    ' Selection is cleared each time so only the one chosen row is acted on.
                    grid.ClearSelection()
                    grid.Rows(1).Selected = True
                    Click(dlg, "InsertToolStripMenuItem_Click")
                    seen.Add(names())
                    grid.ClearSelection()
                    grid.Rows(1).Selected = True
                    Click(dlg, "DeleteToolStripMenuItem_Click")
                    seen.Add(names())
                    grid.ClearSelection()
                    grid.Rows(0).Selected = True
                    Click(dlg, "CopyToolStripMenuItem_Click")
                    grid.Rows(1).Selected = True
                    Click(dlg, "PasteToolStripMenuItem_Click")
                    seen.Add(names())
                    ' Cancel closes the dialog itself, so WhenShown has nothing left to close.
                    Member(Of Button)(dlg, "ButtonCancel").PerformClick()
                End Sub)
            Click(frm, "ToolStripMenuItemEditAdd_Click")
            Assert.Equal({"SY", "width"}, seen(0))
            ' Insert copies the selected row in above it (the copy's cells are Mono's to fill).
            Assert.Equal(3, seen(1).Length)
            Assert.Equal({"SY", "width"}, seen(2))
            ' Paste inserts the copied row above the selected one and keeps every row.
            Assert.Equal({"SY", "SY", "width"}, seen(3))
            ' Cancel leaves the item as it was.
            Assert.Equal(2, CType(List(frm).Items(0).Tag, PayitemCategory.PayItem).ea.Adhocs.Length)
        Finally
            CloseDiscarding(frm)
        End Try
    End Sub

    <ChildFact>
    Public Sub Remove_ThenClosing_AsksToSave_AndSaves()
        ' No Try here because the test closes the form itself.
        Dim db As String = SampleCopy()
        Dim frm As formMain = OpenOn(db)
        Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Drainage")
        List(frm).Items(0).Selected = True
        Click(frm, "ToolStripMenuItemRemove_Click")
        Assert.Equal({"0430175124"}, Rows(frm))

        Dim prompts As New List(Of String)
        ' The second timer waits until one prompt has been seen, so only Yes can answer the save
        ' question and OK answers the box that follows.
        AnswerMessageBox("Yes", prompts)
        AnswerMessageBox("OK", prompts, 1)
        frm.Close()
        ' After answering Yes and OK, Close finishes and the form is disposed.
        Assert.True(frm.IsDisposed)
        Assert.Equal(2, prompts.Count)
        Assert.Contains("modified. Save Changes?", prompts(0))
        Assert.Contains("Pay Item Data saved to - " & db, prompts(1))
        Dim saved As PayitemCategory = New PayitemCategory().Read(db)
        ' Categories(1) is Drainage, which keeps one item after the removal.
        Assert.Single(saved.Categories(1).PayItems)
    End Sub

    <ChildFact>
    Public Sub Closing_Unchanged_AsksNothing()
        Dim frm As formMain = OpenOn(SampleCopy())
        ' Nothing changed, so no prompt appears; if one did, Close would block because no timer is
        ' armed.
        frm.Close()
        Assert.True(frm.IsDisposed)
    End Sub

    <ChildFact>
    Public Sub About_ShowsAndCloses_AndExitCloses()
        ' An empty path opens the form with no database loaded.
        Dim frm As formMain = OpenOn("")
        Dim title As String = Nothing
        WhenShown(Of PayItemAECEditor.formAbout)(
            Sub(dlg)
                title = dlg.Text
                ' The About box is closed through its accept button.
                dlg.AcceptButton.PerformClick()
            End Sub)
        Click(frm, "AboutToolStripMenuItem_Click")
        Assert.StartsWith("About ", title)
        Click(frm, "ExitToolStripMenuItem_Click")
        Assert.True(frm.IsDisposed)
    End Sub

End Class
