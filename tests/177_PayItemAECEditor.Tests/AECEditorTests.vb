Imports System.IO
Imports PayItemAECEditor
Imports Xunit

Public Class AECEditorTests

    ''' <summary>
    ''' Tests pick categories through this tree; setting its SelectedNode is what fills the pay item
    ''' list that Rows and List read back.
    ''' </summary>
    Private Shared Function Tree(frm As formMain) As TreeView
        Return Member(Of TreeView)(frm, "TreeViewFloridaCategories")
    End Function

    Private Shared Function List(frm As formMain) As ListView
        Return Member(Of ListView)(frm, "ListViewPayItemsAEC")
    End Function

    ''' <summary>
    ''' The status texts are compared exactly or by prefix, so any change to their wording breaks
    ''' these tests.
    ''' </summary>
    Private Shared Function Status(frm As formMain) As String
        Return Member(Of ToolStripStatusLabel)(frm, "ToolStripStatusLabel1").Text
    End Function

    ''' <summary>
    ''' Item texts are the pay item IDs in the padded form the editor shows: "101-1" appears as
    ''' "0101  1", and "285-709" as "0285709".
    ''' </summary>
    Private Shared Function Rows(frm As formMain) As List(Of String)
        Return List(frm).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList
    End Function

    <Fact>
    Public Sub Load_ReadsAecMergeAndCategoriesIntoTheTree()
        Dim frm As formMain = OpenMain()
        Try
            ' Only the prefix is checked, because the path that follows depends on where the data
            ' files are found.
            Assert.StartsWith("Pay Item Data read from - ", Status(frm))
            Dim root As TreeNode = Tree(frm).Nodes(0)
            Assert.Equal("Florida Categories", root.Text)
            Assert.Equal({"General Requirements", "Earthwork", "Base Courses", "Uncategorized"},
                         root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
            ' A parent category passes its items to its children; each item sits in the first
            ' range that holds it, and the rest fall to Uncategorized.
            Assert.Null(root.Nodes(0).Tag)
            Tree(frm).SelectedNode = FindNode(root.Nodes, "Mobilization")
            Assert.Equal({"0101  1"}, Rows(frm).ToArray)
            Tree(frm).SelectedNode = FindNode(root.Nodes, "Uncategorized")
            Assert.Equal({"9999  1"}, Rows(frm).ToArray)
            ' SubItems(1) holds the description, so this checks that the contingency item kept its
            ' text and did not just keep its ID.
            Assert.Equal("INITIAL CONTINGENCY AMOUNT", List(frm).Items(0).SubItems(1).Text)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Search_SelectsTheItemsCategoryAndRow()
        Dim frm As formMain = OpenMain()
        Try
            Dim box = Member(Of ToolStripTextBox)(frm, "ToolStripTextBoxPayItemSearch")
            Assert.True(box.Enabled)
            ' The search text is given in the padded form, and a hit must select both the owning
            ' category node and the matching row.
            box.Text = "0285709"
            Invoke(frm, "Search")
            Assert.Equal("Base Courses", Tree(frm).SelectedNode.Text)
            Assert.Equal("0285709", List(frm).SelectedItems(0).Text)
            ' A hit sets the status back to "Ready", and a miss, as with "777-7", reports "Pay
            ' item not found." instead.
            Assert.Equal("Ready", Status(frm))
            box.Text = "777-7"
            Invoke(frm, "Search")
            Assert.Equal("Pay item not found.", Status(frm))
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditAdd_EditsTheSelectedItem_AndAddsACopy()
        Dim frm As formMain = OpenMain()
        Try
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Base Courses")
            ' A selected row makes the dialog edit that item. With no selection it adds a new one,
            ' as EditAdd_Apply_RefusesAnEmptyId shows.
            List(frm).Items(0).Selected = True
            ' The dialog handler is registered before the menu click, because that click is what
            ' opens the dialog.
            WhenShown(Of formEditAddAEC)(
                Sub(dlg)
                    Assert.Equal("0285709", Member(Of TextBox)(dlg, "TextBoxPayItemID").Text)
                    Member(Of TextBox)(dlg, "TextBoxDescription").Text = "OPTIONAL BASE, GROUP 10"
                    Member(Of DataGridView)(dlg, "DataGridViewAdhocs").Rows.Add("thickness", "0.8")
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                End Sub)
            Click(frm, "ToolStripMenuItemEditAddAEC_Click")
            Assert.Equal("OPTIONAL BASE, GROUP 10", List(frm).Items(0).SubItems(1).Text)
            Dim edited = CType(List(frm).Items(0).Tag, AECPayItems.PayItem)
            ' The new adhoc is appended after the item's existing "width" adhoc, so the expected
            ' order is width, then thickness.
            Assert.Equal({"width", "thickness"}, edited.AdhocGroup.Adhocs.Select(Function(a) a.Name).ToArray)

            List(frm).Items(0).Selected = True
            WhenShown(Of formEditAddAEC)(
                Sub(dlg)
                    Member(Of CheckBox)(dlg, "CheckBoxAddPayItem").Checked = True
                    ' The ID is typed with a dash; row 91 expects "0285710", so Apply normalises
                    ' it the same way the loader does.
                    Member(Of TextBox)(dlg, "TextBoxPayItemID").Text = "285-710"
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                End Sub)
            Click(frm, "ToolStripMenuItemEditAddAEC_Click")
            ' The copy lands in the same category as its source and is listed after it.
            Assert.Equal({"0285709", "0285710"}, Rows(frm).ToArray)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditAdd_AddsACopyOfAnItemWhoseAdhocsWereAllDeleted()
        Dim frm As formMain = OpenMain()
        Try
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Base Courses")
            List(frm).Items(0).Selected = True
            WhenShown(Of formEditAddAEC)(
                Sub(dlg)
                    ' Clearing every row leaves Adhocs as Nothing, not as an empty list, as row
                    ' 109 asserts.
                    Member(Of DataGridView)(dlg, "DataGridViewAdhocs").Rows.Clear()
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                End Sub)
            Click(frm, "ToolStripMenuItemEditAddAEC_Click")
            Assert.Null(CType(List(frm).Items(0).Tag, AECPayItems.PayItem).AdhocGroup.Adhocs)

            List(frm).Items(0).Selected = True
            ' Adding a copy must still work when the source item has no adhocs at all.
            WhenShown(Of formEditAddAEC)(
                Sub(dlg)
                    Member(Of CheckBox)(dlg, "CheckBoxAddPayItem").Checked = True
                    Member(Of TextBox)(dlg, "TextBoxPayItemID").Text = "285-710"
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                End Sub)
            Click(frm, "ToolStripMenuItemEditAddAEC_Click")
            Assert.Equal({"0285709", "0285710"}, Rows(frm).ToArray)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditAdd_Apply_RefusesAnEmptyId()
        Dim frm As formMain = OpenMain()
        Try
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Earthwork")
            ' The label is read inside the handler, while the dialog is still showing.
            Dim status As String = Nothing
            ' No row selected: the dialog adds a new item and starts from placeholders.
            WhenShown(Of formEditAddAEC)(
                Sub(dlg)
                    Member(Of Button)(dlg, "ButtonApply").PerformClick()
                    status = Member(Of Label)(dlg, "LabelStatus").Text
                End Sub)
            Click(frm, "ToolStripMenuItemEditAddAEC_Click")
            ' The refusal leaves the category unchanged: Earthwork still lists only its one item.
            Assert.Equal("Must enter valid pay item.", status)
            Assert.Equal({"0120  1"}, Rows(frm).ToArray)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Remove_ThenSave_WritesTheRemainingItems()
        Dim frm As formMain = OpenMain()
        Try
            ' This category holds a single item, so removing it must leave the list empty.
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Maintenance of Traffic")
            List(frm).Items(0).Selected = True
            Click(frm, "ToolStripMenuItemRemoveAEC_Click")
            Assert.Empty(Rows(frm))

            ' A fresh name for each run keeps saved copies from colliding or overwriting the
            ' loaded file.
            Dim copy As String = Path.Combine(SoftwareFolder, "saved_" & Guid.NewGuid.ToString("N") & ".xml")
            Assert.True(CBool(ModuleCall("SaveDatabase", copy)))
            Dim saved As AECPayItems = New AECPayItems().Read(copy)
            ' The saved file keeps the remaining four items in their original order, without the
            ' removed one.
            Assert.Equal({"0101  1", "0120  1", "0285709", "9999  1"},
                         saved.Items.Select(Function(p) p.PayItemID.ID).ToArray)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Save_WritesBackToTheFileRead()
        ' Private copies of both data files let the save overwrite its source without touching the
        ' data the other tests load.
        Dim folder As String = Path.Combine(SoftwareFolder, "save_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        For Each f In {"AECMERGE.XML", "FloridaCategories.xml"}
            File.Copy(DataFile(f), Path.Combine(folder, f))
        Next
        Dim frm As formMain = OpenMain()
        Try
            ' What Open does once its file dialogs have answered.
            ModuleCall("LoadEntityAECMergeDB", Path.Combine(folder, "AECMERGE.XML"))
            ModuleCall("LoadCategories", Path.Combine(folder, "FloridaCategories.xml"))
            ' Uncategorized holds only "9999  1", so removing its first row drops that item.
            Tree(frm).SelectedNode = FindNode(Tree(frm).Nodes, "Uncategorized")
            List(frm).Items(0).Selected = True
            Click(frm, "ToolStripMenuItemRemoveAEC_Click")
            Click(frm, "SaveToolStripMenuItem_Click")
            ' Save writes to the path the data was last read from, here the private copy, and
            ' reports that path in the status text.
            Assert.Equal("Pay Item Data saved to - " & Path.Combine(folder, "AECMERGE.XML"), Status(frm))
            Dim saved As AECPayItems = New AECPayItems().Read(Path.Combine(folder, "AECMERGE.XML"))
            ' The file starts with five items and keeps four once "9999  1" is removed.
            Assert.Equal(4, saved.Count)
            Assert.DoesNotContain("9999  1", saved.Items.Select(Function(p) p.PayItemID.ID))
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub About_ShowsAndCloses_AndExitClosesTheEditor()
        Dim frm As formMain = OpenMain()
        Dim title As String = Nothing
        WhenShown(Of formAbout)(
            Sub(dlg)
                title = dlg.Text
                ' Pressing the dialog's accept button is what closes About and lets the click
                ' return.
                dlg.AcceptButton.PerformClick()
            End Sub)
        Click(frm, "AboutToolStripMenuItem_Click")
        Assert.Equal("About PayItemAECEditor", title)
        ' Exit disposes the form, so this test needs no Finally to close it.
        Click(frm, "ExitToolStripMenuItem_Click")
        Assert.True(frm.IsDisposed)
    End Sub

End Class
