Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports EntityManagerCore
Imports Xunit

''' <summary>The palette's start-up checks and its pay-item database: saving the custom database and opening it at
''' the next start instead of importing the default ones.</summary>
Public Class DatabaseTests
    Inherits EntityManagerSession

    <Fact>
    Public Sub Emx_WithoutTheLayerTemplate_FailsToStartAfterRetryingTheDefaults()
        Dim soft = Path.Combine(Dir, "software")
        For Each f In Directory.GetFiles(Software, "*", SearchOption.AllDirectories)
            Dim target = Path.Combine(soft, f.Substring(Software.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
        File.Delete(Path.Combine(soft, "Data", "Templates", "fdotmaster.dwt"))
        Environment.SetEnvironmentVariable("PELTELIN2025.C3D.LOCAL", soft)
        Dim text As String
        Using d = Driver()
            text = Run("EMX")
        End Using
        Assert.Equal(2, text.Split({"Critical PELTELIN layer template"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Entity Manager failed to start.", text)
        Assert.DoesNotContain("Ready", text)
        Assert.Null(moduleMain.frmMain)
    End Sub

    <Fact>
    Public Sub SavedCustomDatabase_IsOpenedAtTheNextStart()
        Dim custom = Path.Combine(Dir, "Custom", "PayitemDB.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(custom))
        File.WriteAllText(custom, "")
        Using d = Driver()
            Run("EMX")
            moduleMain.Proj.CustomDatabasePath = custom
            ModalDriver.Call(moduleMain.frmMain, "ToolStripMenuItemSavePayitemDatabase_Click", Nothing, EventArgs.Empty)
        End Using
        Dim saved = File.ReadAllText(custom)
        Assert.Contains("0110  1  1", saved)
        Assert.Contains("Earthwork", saved)
        Assert.Equal(custom, GetSetting(moduleMain.AppName, "Database", "Custom", ""))

        ClearPalette()
        Using d = Driver()
            Dim text = Run("EMX")
            Assert.Contains("Ready", text)
            ' No import, so no question about where to save.
            Assert.Empty(d.Messages)
        End Using
        Assert.Equal(custom, moduleMain.Proj.CustomDatabasePath)
        Dim top = moduleMain.tvPayitems.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
        Assert.Contains("Roadway", top)
        Assert.Contains(moduleMain.lvPayitems.Items.Cast(Of ListViewItem)(), Function(i) i.Text = "0285  7")
    End Sub

    <Fact>
    Public Sub ImportDefault_ReloadsTheDefaultDatabasesAndAsksOnlyWhereToSave()
        Using d = Driver()
            Run("EMX")
        End Using
        moduleMain.Proj.CustomDatabasePath = Path.Combine(Dir, "somewhere.xml")
        moduleMain.tvPayitems.Nodes(0).Remove()
        ' A new driver: the save dialog shows the same window again, which the first one has seen.
        Using d = Driver()
            ModalDriver.Call(moduleMain.frmMain, "ToolStripMenuItemImportDefault_Click", Nothing, EventArgs.Empty)
            ' "No" to the details the first time is kept: only the save question comes again.
            Assert.Equal({"Are you sure you want to cancel saving customized database?"}, d.Messages)
        End Using
        Assert.Equal("", moduleMain.Proj.CustomDatabasePath)
        Assert.Equal({"Roadway", "Signing", "Florida Categories"}, moduleMain.tvPayitems.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
    End Sub
End Class
