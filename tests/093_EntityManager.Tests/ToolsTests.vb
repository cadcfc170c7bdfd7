Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports EntityManagerCore
Imports Xunit

''' <summary>The palette's tools: favorites, the environment inspector, place block group (the pay item's unlocked
''' parameters, asked before the tool is loaded by path from APPS\PlaceBlockGroup, which is not here).</summary>
Public Class ToolsTests
    Inherits EntityManagerSession

    <Fact>
    Public Sub Favorites_AddedFromTheListAndRemovedInTheOrganizer()
        ' -1 marks that the favorites form never opened.
        Dim rows = -1
        ' The handler runs when formFavorites opens modally: it counts the favorites, removes the
        ' first and confirms with OK.
        Using d = Driver(Sub(x) x.On(Of formFavorites)(Sub(f)
                                                           Dim grid = Member(Of DataGridView)(f, "DataGridView1")
                                                           ' The grid's new-row placeholder is not a favorite,
                                                           ' so it is left out of the count.
                                                           rows = grid.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow)
                                                           grid.Rows.RemoveAt(0)
                                                           Member(Of Button)(f, "ButtonOK").PerformClick()
                                                       End Sub))
            Run("EMX")
            PickPayItem("0285  7")
            ' Adds the current pay item, "0285  7", as a favorite.
            ModalDriver.Call(moduleMain.frmMain, "AddToFavoritesToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Assert.Equal(1, moduleMain.slFavorites.Count)
            ' A favorite's Path holds the pay item text.
            Dim fav = CType(moduleMain.slFavorites.GetByIndex(0), EntityManager.Favorite)
            Assert.Contains("0285  7", fav.Path)
            ModalDriver.Call(moduleMain.frmMain, "OrganizeFavoritesToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            ' The organizer showed exactly the one favorite added above.
            Assert.Equal(1, rows)
        End Using
        ' OK in the organizer writes the removal back to slFavorites.
        Assert.Equal(0, moduleMain.slFavorites.Count)
    End Sub

    <Fact>
    Public Sub EnvironmentInspector_ShowsTheConfiguredFolders()
        ' The environment class is the 2026 release's (067_PELTELINCADDCivil3DCore).
        Dim previous = Environment.GetEnvironmentVariable("PELTELIN2026.C3D.LOCAL")
        ' The inspector reads the local folder from this variable; its earlier value is kept so it
        ' can be restored.
        Environment.SetEnvironmentVariable("PELTELIN2026.C3D.LOCAL", Dir)
        Dim local As String = Nothing, release As String = Nothing
        ' Reads both text boxes, then closes the inspector so the modal call returns.
        Using d = Driver(Sub(x) x.On(Of formPELTELINEnvironmentInspector)(Sub(f)
                                                                              local = Member(Of TextBox)(f, "txtLocalDirectory").Text
                                                                              release = Member(Of TextBox)(f, "txtReleaseVersion").Text
                                                                              f.Close()
                                                                          End Sub))
            Run("EMX")
            ModalDriver.Call(moduleMain.frmMain, "ToolStripMenuItemVerifyEnvironment_Click", Nothing, EventArgs.Empty)
        End Using
        ' Restored before the assertions, so a failing assertion cannot leave the variable
        ' changed.
        Environment.SetEnvironmentVariable("PELTELIN2026.C3D.LOCAL", previous)
        Assert.Equal(Dir, local)
        ' The release text is the variable's name without ".LOCAL".
        Assert.Equal("PELTELIN2026.C3D", release)
    End Sub

    <Fact>
    Public Sub PlaceBlockGroup_AsksForThePayItemUnlockedParameters()
        ' Nothing means the parameters form never opened.
        Dim seen As String() = Nothing
        Using d = Driver(Sub(x) x.On(Of formSetAllParms)(Sub(f)
                                                             Dim grid = Member(Of DataGridView)(f, "DataGridViewParms")
                                                             ' Each grid row is read as "name=value", e.g.
                                                             ' "posts=1".
                                                             seen = grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value) & "=" & CStr(r.Cells(1).Value)).ToArray()
                                                             ' The first parameter is changed to "2" before OK,
                                                             ' so the change must reach ModifiedAdhocs.
                                                             grid.Rows(0).Cells(1).Value = "2"
                                                             Member(Of Button)(f, "ButtonOK").PerformClick()
                                                         End Sub))
            Run("EMX")
            ' "0700  1 11" is the STOP sign pay item, the one with a block.
            PickPayItem("0700  1 11")
            ModalDriver.Call(moduleMain.frmMain, "ToolStripMenuItemPlaceBlockGroup_Click", Nothing, EventArgs.Empty)
        End Using
        ' The pay item has one unlocked parameter, posts, at 1.
        Assert.Equal({"posts=1"}, seen)
        ' ModifiedAdhocs is a shared field of moduleSetParms, read by reflection; it holds the
        ' parameters changed in the form.
        Dim modified = CType(GetType(Main).Assembly.GetType("EntityManagerCore.moduleSetParms").GetField("ModifiedAdhocs").GetValue(Nothing), List(Of EntityAttributes.Adhoc))
        Dim posts = modified.Single()
        ' The tag keeps the typed value in double quotes: "2" is stored as "\"2\"".
        Assert.Equal("""2""", posts.Tag)
    End Sub

    ''' <summary>A value of the plug-in's settings (My.Settings), by name.</summary>
    Private Shared Function Setting(name As String) As Object
        ' My.MySettings is Friend in the plug-in assembly, so its Default instance is reached by
        ' reflection.
        Dim settings = GetType(Main).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing)
        Return settings.GetType().GetProperty(name).GetValue(settings)
    End Function

    <Fact>
    Public Sub Options_OKKeepsTheSettingsAndUpdatesThePalette_CancelDropsThem()
        ' pass counts how often the Options form has opened.
        Dim pass = 0
        Using d = Driver(Sub(x) x.On(Of formOptions)(Sub(f)
                                                         pass += 1
                                                         Member(Of CheckBox)(f, "CheckBoxShowDrawingTools").Checked = False
                                                         Member(Of CheckBox)(f, "CheckBoxShowLayerWarning").Checked = False
                                                         ' Both passes uncheck the same boxes; the first
                                                         ' cancels and the second confirms, so only the
                                                         ' second may change the settings.
                                                         Member(Of Button)(f, If(pass = 1, "ButtonCancel", "ButtonOK")).PerformClick()
                                                     End Sub))
            Run("EMX")
            Dim open = Sub() ModalDriver.Call(moduleMain.frmMain, "ToolStripMenuItemOptions_Click", Nothing, EventArgs.Empty)
            open()
            ' After Cancel the setting is still on.
            Assert.True(CBool(Setting("ShowDrawingTools")))
            open()
        End Using
        Assert.Equal(2, pass)
        ' After OK the setting is off and saved as such.
        Assert.False(CBool(Setting("ShowDrawingTools")))
        ' OK also updates the palette's menu items to match the settings.
        Assert.False(Member(Of ToolStripMenuItem)(moduleMain.frmMain, "ToolStripMenuItemShowDrawingTools").Checked)
        Assert.False(Member(Of ToolStripMenuItem)(moduleMain.frmMain, "ToolStripMenuItemShowLayerWarning").Checked)
    End Sub

    <Fact>
    Public Sub Quit_TakesTheContextMenusAwayAndKeepsThePaletteSettings()
        Using d = Driver()
            Run("EMX")
            ' EMX has added its context menu before QUIT.
            Assert.Contains(Autodesk.AutoCAD.ApplicationServices.Application.DefaultContextMenus, Function(m) m.Title = "PELTELIN Entity Manager")
            PickPayItem("0285  7")
            ' QUIT ends the session, which must take the menu away and store the current pay item.
            Type("QUIT")
        End Using
        Assert.DoesNotContain(Autodesk.AutoCAD.ApplicationServices.Application.DefaultContextMenus, Function(m) m.Title = "PELTELIN Entity Manager")
        ' The last pay item viewed is kept for the next start.
        Assert.Contains("0285  7", GetSetting(moduleMain.AppName, "TreeView\CurrentPath", "Path", ""))
    End Sub
End Class
