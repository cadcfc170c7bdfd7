Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports AutodeskHost
Imports EntityManagerCore
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>EMX: the palette built from the configured databases, and the palette's own tools.</summary>
Public Class PaletteTests
    Inherits EntityManagerSession

    <Fact>
    Public Sub Emx_BuildsThePaletteFromTheConfiguredDatabases()
        Dim text As String
        Using d = Driver()
            ' Run returns the command-line text, checked for "Ready" once the session has closed.
            text = Run("EMX")
            Assert.Null(Session.LastError)
            ' Importing the default databases asks where to save the custom one; the test cancels.
            Assert.Equal({"Do you want to see the details?", "Are you sure you want to cancel saving customized database?"}, d.Messages)
        End Using
        Assert.Contains("Ready", text)
        ' ps is the palette set; it must be visible and named after the plug-in.
        Assert.True(moduleMain.ps.Visible)
        Assert.Equal("PELTELIN Entity Manager", moduleMain.ps.Name)
        Dim top = moduleMain.tvPayitems.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
        ' Top-level tree nodes, compared in order.
        Assert.Equal({"Roadway", "Signing", "Florida Categories"}, top)
        ' Only rows tagged with EntityAttributes are pay items; other rows in the list are left
        ' out.
        Dim items = moduleMain.lvPayitems.Items.Cast(Of ListViewItem)().Where(Function(i) TypeOf i.Tag Is EntityAttributes).Select(Function(i) i.Text).ToList()
        Assert.Contains("0110  1  1", items)
        Assert.Contains("0700  1 11", items)
        ' A pay item's tag carries the layer and block that entities with it are drawn with, e.g.
        ' "0700  1 11" gives layer PAY_SignSinglePost and block STOP.
        Dim stopSign = CType(moduleMain.lvPayitems.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "0700  1 11").Tag, EntityAttributes)
        Assert.Equal("PAY_SignSinglePost", stopSign.Layer)
        Assert.Equal("STOP", stopSign.Block)
        ' The session leaves a log file at Main.Log.Filepath.
        Assert.True(File.Exists(Main.Log.Filepath))
    End Sub

    <Fact>
    Public Sub Filter_ListsThePayItemsWhoseTextHoldsTheWords()
        Using d = Driver()
            Run("EMX")
        End Using
        Dim filter = Member(Of ToolStripTextBox)(moduleMain.frmMain, "ToolStripTextBoxFilter")
        filter.Text = "EXCAVATION"
        ' The filter runs from the KeyUp handler with Enter, called directly rather than by a key
        ' press.
        ModalDriver.Call(moduleMain.frmMain, "ToolStripTextBoxFilter_KeyUp", filter, New KeyEventArgs(Keys.Enter))
        ' Matches go into a separate list that becomes visible.
        Assert.True(moduleMain.lvFilteredPayitems.Visible)
        Dim found = moduleMain.lvFilteredPayitems.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
        Assert.Contains("0120  1", found)
        ' "0110  1  1" is clearing and grubbing, whose text lacks EXCAVATION, so it must not
        ' appear.
        Assert.DoesNotContain("0110  1  1", found)
    End Sub

    <Fact>
    Public Sub Search_SelectsThePayItemHoldingTheText()
        Using d = Driver()
            Run("EMX")
        End Using
        ' Setting Text alone, with no key event, is enough: the selection follows the search text.
        Member(Of ToolStripTextBox)(moduleMain.frmMain, "ToolStripTextBoxSearch").Text = "0285"
        Assert.Equal("0285  7", moduleMain.lvPayitems.SelectedItems(0).Text)
        ' The tree also moves to the category node that holds the found pay item.
        Assert.Equal("Base Courses", moduleMain.tvPayitems.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub SelectedList_ItsCheckedPayItemsGoOnTheEntitiesTogether()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            ' Cleared so only the two pay items chosen below are selected.
            moduleMain.lvPayitems.SelectedItems.Clear()
            For Each p In {"0110  1  1", "0285  7"}
                ' The Tag check skips rows with the same text that are not pay items.
                moduleMain.lvPayitems.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = p AndAlso TypeOf i.Tag Is EntityAttributes).Selected = True
            Next
            ' Copies the selected pay items into the selected list, kept in the order shown in the
            ' assertion.
            ModalDriver.Call(moduleMain.frmMain, "ToolStripButtonAddToSelected_Click", Nothing, EventArgs.Empty)
            Dim list = Member(Of ListView)(moduleMain.frmMain, "ListViewSelectedPayitems")
            Assert.Equal({"0110  1  1", "0285  7"}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
            For Each i As ListViewItem In list.Items
                i.Checked = True
            Next
            ' Every row checked, plus this box, makes the append command put all checked pay items
            ' on the entity instead of only the current one.
            Member(Of CheckBox)(moduleMain.frmMain, "CheckBoxDrawWithCheckedPayItems").Checked = True
            ' h(1) is the circle; the empty answer ends the selection before SAVE.
            Type("PELTELIN_EMX_AppendsPayitems", h(1), "", "SAVE")
        End Using
        Dim circle = Entities(Drawing)(1)
        Dim items = circle.XData.AsArray().Where(Function(v) CStr(v.Value).StartsWith("PayItem=")).Select(Function(v) CStr(v.Value)).ToArray()
        ' Both pay items land on the circle, in list order.
        Assert.Equal({"PayItem=0110  1  1", "PayItem=0285  7"}, items)
    End Sub

    <Fact>
    Public Sub Highlight_MarksTheObjectsWithOrWithoutPayItems_OrShowsOnlyThem()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            ' Only h(0) gets a pay item, so the three entities split into {h(0)} with pay items
            ' and {h(1), h(2)} without.
            PickPayItem("0110  1  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
        End Using
        ' The menu item is passed as sender, so one handler serves every highlight item and tells
        ' them apart by sender.
        Dim pick = Sub(name As String) ModalDriver.Call(moduleMain.frmMain, "HighlightToolStripMenuItems_Click", Member(Of ToolStripMenuItem)(moduleMain.frmMain, name), EventArgs.Empty)
        ' Handles are sorted so the comparisons do not depend on the order entities are returned.
        Dim lit = Function() Display.Highlighted.Select(Function(x) x.Handle.ToString()).OrderBy(Function(x) x).ToArray()
        ' Display.Drawn maps each entity to its draw state; shown keeps only those whose
        ' EntityDrawn is true.
        Dim shown = Function() Display.Drawn.Where(Function(x) x.Value.EntityDrawn).Select(Function(x) x.Key.Handle.ToString()).OrderBy(Function(x) x).ToArray()
        ' Highlight mode (the default): the objects carrying pay items, then those without.
        pick("ToolStripMenuItemHighlightObjectsWithPayItems")
        Assert.Equal({h(0)}, lit())
        pick("ToolStripMenuItemHighlightObjectsWithoutPayItems")
        ' The same handler re-highlights from scratch: h(0) is no longer lit once the other choice
        ' is made.
        Assert.Equal({h(1), h(2)}.OrderBy(Function(x) x).ToArray(), lit())
        ' Show mode: the other objects of model space are not drawn.
        ModalDriver.Call(moduleMain.frmMain, "HighlightorShowToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        pick("ToolStripMenuItemHighlightObjectsWithPayItems")
        Assert.Equal({h(0)}, shown())
        ' Drawn holds all three entities, hidden ones included, so show mode records a state for
        ' each entity rather than only for those shown.
        Assert.Equal(3, Display.Drawn.Count)
        pick("ToolStripMenuItemHighlightObjectsWithoutPayItems")
        Assert.Equal({h(1), h(2)}.OrderBy(Function(x) x).ToArray(), shown())
        pick("ToolStripMenuItemClearHighlight")
        ' Clearing empties Drawn entirely, not just the drawn flags.
        Assert.Empty(Display.Drawn)
    End Sub

    <Fact>
    Public Sub ShowMode_StaysOnAfterARegenAndAnEmptyShowBlocks()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
        End Using
        Dim pick = Sub(name As String) ModalDriver.Call(moduleMain.frmMain, "HighlightToolStripMenuItems_Click", Member(Of ToolStripMenuItem)(moduleMain.frmMain, name), EventArgs.Empty)
        Dim shown = Function() Display.Drawn.Where(Function(x) x.Value.EntityDrawn).Select(Function(x) x.Key.Handle.ToString()).ToArray()
        ' Switches to show mode before choosing what to show.
        ModalDriver.Call(moduleMain.frmMain, "HighlightorShowToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        pick("ToolStripMenuItemHighlightObjectsWithPayItems")
        ' Later regenerations, and SHOWBLOCKS answered with no text while it shows no blocks, keep the filter.
        Session.ActiveDocument.Editor.Regen()
        ' After a regeneration the filter still shows only h(0).
        Assert.Equal({h(0)}, shown())
        Using d = Driver()
            ' SHOWBLOCKS answered with no text, in a new session on the same document.
            Type("SHOWBLOCKS", "")
        End Using
        Session.ActiveDocument.Editor.Regen()
        ' The filter survives both the SHOWBLOCKS answer and the next regeneration.
        Assert.Equal({h(0)}, shown())
        ' Leaves the display cleared when the test ends.
        pick("ToolStripMenuItemClearHighlight")
    End Sub

    <Fact>
    Public Sub ContextMenu_ShowPayItemDataRunsIdentify()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0120  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            ' Single requires EMX to have added exactly one default context menu with this title.
            Dim menu = Autodesk.AutoCAD.ApplicationServices.Application.DefaultContextMenus.Single(Function(m) m.Title = "PELTELIN Entity Manager")
            ' Emptied so any rows found at the end can only come from the identify run.
            Member(Of ListView)(moduleMain.frmMain, "ListViewProperties").Items.Clear()
            ' The click starts the identify command; the next Type answers its prompt with h(0)
            ' and ends the selection.
            menu.MenuItems.First(Function(m) m.Text = "Show pay item data").PerformClick()
            Dim text = Type("", h(0), "")
            Assert.Contains("Command: PELTELIN_EMX_IdentifyEntity", text)
        End Using
        Assert.Contains(Member(Of ListView)(moduleMain.frmMain, "ListViewProperties").Items.Cast(Of ListViewItem)(), Function(i) i.Text.Contains("0120  1") OrElse (i.SubItems.Count > 1 AndAlso i.SubItems(1).Text.Contains("0120  1")))
    End Sub
End Class
