Imports Acad
Imports EntityManagerCore
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>EMX: the palette built from the configured databases.</summary>
Public Class PaletteTests
    Inherits EntityManagerSession

    <Fact>
    Public Sub Emx_BuildsThePaletteFromTheConfiguredDatabases()
        Dim text As String
        Using d = Driver()
            text = Run("EMX")
            Assert.Null(Session.LastError)
            ' Importing the default databases asks where to save the custom one; the test cancels.
            Assert.Equal({"Do you want to see the details?", "Are you sure you want to cancel saving customized database?"}, d.Messages)
        End Using
        Assert.Contains("Ready", text)
        Assert.True(moduleMain.ps.Visible)
        Assert.Equal("PELTELIN Entity Manager", moduleMain.ps.Name)
        Dim top = moduleMain.tvPayitems.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
        Assert.Equal({"Roadway", "Signing", "Florida Categories"}, top)
        Dim items = moduleMain.lvPayitems.Items.Cast(Of ListViewItem)().Where(Function(i) TypeOf i.Tag Is EntityAttributes).Select(Function(i) i.Text).ToList()
        Assert.Contains("0110  1  1", items)
        Assert.Contains("0700  1 11", items)
        Dim stopSign = CType(moduleMain.lvPayitems.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "0700  1 11").Tag, EntityAttributes)
        Assert.Equal("PAY_SignSinglePost", stopSign.Layer)
        Assert.Equal("STOP", stopSign.Block)
        Assert.True(File.Exists(Main.Log.Filepath))
    End Sub
End Class
