Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports AutodeskHost
Imports EntityManagerCore
Imports Xunit

''' <summary>The draw commands (the host's drawing command, then the new objects get the selected pay items), the
''' selection list, and the block finder overrule (SHOWBLOCKS, SHOWCOLOR).</summary>
Public Class DrawTests
    Inherits EntityManagerSession

    ''' <summary>The palette's Debug menu item: the table data window.</summary>
    Private Shared Sub OpenTableData()
        ModalDriver.Call(moduleMain.frmMain, "ToolStripMenuItemDebug_Click", Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub DrawLine_TagsTheNewLineWithTheSelectedPayItem()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0120  1")
            ' The empty line ends the LINE prompts, and SAVE writes the drawing so that Entities
            ' can read it back from the file.
            Dim text = Type("PELTELIN_EMX_Draw_line", "10,10", "30,10", "", "SAVE")
            Assert.Null(Session.LastError)
        End Using
        ' The test drawing starts with three entities (line, circle, block reference), so the new
        ' line is the fourth; the line already there gets no xdata.
        Dim e = Entities(Drawing)
        Assert.Equal(4, e.Length)
        Dim drawn = CType(e(3), Line)
        Assert.Equal(30.0, drawn.EndPoint.X)
        Assert.Contains(drawn.XData.AsArray(), Function(v) CStr(v.Value) = "PayItem=0120  1")
        Assert.Equal("PAY_Excavation", drawn.Layer)
        Assert.Null(e(0).XData)
    End Sub

    <Fact>
    Public Sub DrawLine_WithoutAPayItem_DrawsNothingTagged()
        Using d = Driver()
            Run("EMX")
            ' With no pay item selected, the command still runs and saves, but the entity count
            ' stays at three.
            moduleMain.SelectedPayitem = Nothing
            Type("PELTELIN_EMX_Draw_line", "SAVE")
        End Using
        Assert.Equal(3, Entities(Drawing).Length)
    End Sub

    <Fact>
    Public Sub DebugSelection_ListsTheSelectedObjectsInTheTableData()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            ' Only the line (h(0)) is tagged here, so of the two objects picked next only the line
            ' carries xdata.
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            OpenTableData()
            Type("PELTELIN_EMX_DebugSelection", h(0), h(1), "")
        End Using
        ' In each row, column 1 holds the object's type name and column 3 its handle.
        Dim rows = Member(Of ListView)(moduleMain.frmTableData, "ListViewSelectionSet").Items.Cast(Of ListViewItem)().ToArray()
        Assert.Equal({"LINE", "CIRCLE"}, rows.Select(Function(r) r.SubItems(1).Text).ToArray())
        Assert.Equal({h(0), h(1)}, rows.Select(Function(r) r.SubItems(3).Text).ToArray())
        ' Green marks an object carrying xdata.
        Assert.Equal(System.Drawing.Color.DarkGreen, rows(0).ForeColor)
        ' The circle has no xdata, so it is shown in navy.
        Assert.Equal(System.Drawing.Color.Navy, rows(1).ForeColor)
        ' The table data form stays open after the driver is gone, so the test closes it itself.
        moduleMain.frmTableData.Close()
    End Sub

    <Fact>
    Public Sub TableData_SwitchingTabsShowsTheXDataNoteOnTheObjectTabsOnly()
        Using d = Driver()
            Run("EMX")
            OpenTableData()
        End Using
        Dim f = moduleMain.frmTableData
        Dim note = Member(Of ToolStripStatusLabel)(f, "ToolStripStatusLabel1")
        Dim tabs = Member(Of TabControl)(f, "TabControlMain")
        ' The xdata note is hidden on the registered applications tab and shown again on the
        ' all-objects tab.
        tabs.SelectedTab = Member(Of TabPage)(f, "TabPageRegisteredApplicationObjects")
        Assert.False(note.Visible)
        tabs.SelectedTab = Member(Of TabPage)(f, "TabPageAllObjects")
        Assert.True(note.Visible)
        f.Close()
    End Sub

    <Fact>
    Public Sub ShowBlocks_FillsTheReferencesOfBlocksNamedWithTheTextInTheChosenColour()
        ' h(2) is the SIGN-STOP reference at (200,0); "stop" matches that name, and its radius 2
        ' circle fills between X 198 and 202, in the default colour 3.
        Dim h = EntityHandles()
        Using d = Driver()
            Run("SHOWBLOCKS", "stop")
            Dim drawn = Display.Drawn.Single()
            Assert.Equal(h(2), drawn.Key.Handle.ToString())
            Dim polygon = drawn.Value.Geometry.Polygons.Single()
            Assert.Equal(CShort(3), polygon.color)
            Assert.Equal(Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways, polygon.fill)
            Assert.Equal({198.0, 198.0, 202.0, 202.0}, polygon.points.Cast(Of Autodesk.AutoCAD.Geometry.Point3d)().Select(Function(p) p.X).ToArray())
            ' SHOWCOLOR changes the colour of the fill that is already shown, without running
            ' SHOWBLOCKS again.
            Type("SHOWCOLOR", "5")
            Assert.Equal(CShort(5), Display.Drawn.Single().Value.Geometry.Polygons.Single().color)
            ' Another text finds nothing; an empty text takes the overrule off.
            Type("SHOWBLOCKS", "yield")
            Assert.Empty(Display.Drawn)
            Type("SHOWBLOCKS", "stop", "SHOWBLOCKS", "")
            ' The regen redraws the drawing once the overrule is off, so an empty Display.Drawn
            ' means nothing is filled any more.
            Session.ActiveDocument.Editor.Regen()
            Assert.Empty(Display.Drawn)
        End Using
    End Sub
End Class
