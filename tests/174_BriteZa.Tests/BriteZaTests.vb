Imports System.IO
Imports Bentley.Host
Imports Ustation
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in loaded through ustation.exe's dispatch, and the replace-cell form's handlers (nothing in the add-in opens
''' that form) on a file of sheet models holding border cells from a cell library made for the tests.
''' </summary>
Public Class BriteZaTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "briteza-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' Resetting the host before building the files means each test starts with no design left
        ' from the one before.
        Ustation.Ustation.Reset()
        Dim library As String = Path.Combine(dir, "borders.cel")
        ' Border A spans 0..17 x 0..11, Border B 0..22 x 0..17; each sheet gets a Border A at the origin.
        Ustation.Ustation.Run("file new """ & library & """",
            "model create ""Border A""", "place line 0,0 17,0", "place line 0,0 0,11",
            "model create ""Border B""", "place line 0,0 22,0", "place line 0,0 0,17", "file save",
            "file new """ & Path.Combine(dir, "plans.dgn") & """", "attach library """ & library & """",
            "active cell Border A", "place cell", "point absolute 0,0", "reset",
            "model create Sheet1", "model type Sheet", "place cell", "point absolute 0,0", "reset",
            "model create Sheet2", "model type Sheet", "place cell", "point absolute 0,0", "reset",
            "model active Default")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Forms are closed before the host is reset, so none acts on a design that is gone.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
        Ustation.Ustation.Reset()
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Single fails on none or several cells, so a replacement that added a cell instead of
    ''' swapping would fail here.
    ''' </summary>
    Private Shared Function CellIn(model As String) As String
        Return HostRuntime.ActiveDesign.FindModel(model).Elements.Single(Function(e) e.Type = "Cell").Values("name")
    End Function

    Private Shared Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().SingleOrDefault()
    End Function

    <Fact>
    Public Sub Load_ClearsTheActiveCellAndShowsTheNotesForm_OrTheStructuresFormInTheBridgeModeler()
        Dim output As String = Ustation.Ustation.Run("mdl load BriteZa")

        ' The host echoes each command it runs after "> ".
        Assert.Contains("> active cell clear", output)
        Assert.Equal("", Bentley.MstnPlatformNET.Settings.CellName)
        Assert.NotNull(OpenForm(Of BriteZa.FrmPlaceNotes)())
        Assert.Null(OpenForm(Of BriteZa.FrmMELTARAStructures)())

        ' The add-in is loaded again after _ENGINENAME names the bridge modeler, which makes it
        ' open the structures form instead.
        Ustation.Ustation.Run("mdl unload BriteZa", "define _ENGINENAME OpenBridgeModeler", "mdl load BriteZa")
        Assert.NotNull(OpenForm(Of BriteZa.FrmMELTARAStructures)())
    End Sub

    <Fact>
    Public Sub ReplaceCells_ReplacesTheBorderInEverySheetModelByTheActiveCell()
        ' The active cell is the one that replaces the borders.
        Ustation.Ustation.Run("active cell Border B")
        Using form As New BriteZa.FrmReplaceCell()
            ' The handler also shows the active cell's name in TextBox2.
            ModalDriver.Call(form, "Button3_Click", Nothing, EventArgs.Empty)
            Assert.Equal("Border B", ModalDriver.Field(Of TextBox)(form, "_TextBox2").Text)
        End Using

        Assert.Equal("Border B", CellIn("Sheet1"))
        Assert.Equal("Border B", CellIn("Sheet2"))
        ' Default is not a sheet model, so its Border A stays.
        Assert.Equal("Border A", CellIn("Default"))
        ' The replacement leaves no tool running.
        Assert.Null(HostRuntime.ActiveTool)
    End Sub

    <Fact>
    Public Sub ReplaceSingleCell_ReplacesOnlyTheActiveSheet_AndRefusesAModelThatIsNoSheet()
        Ustation.Ustation.Run("active cell Border B")
        Using driver As New ModalDriver(), form As New BriteZa.FrmReplaceCell()
            ' With Default active, the handler only reports that it is not in a sheet model.
            ModalDriver.Call(form, "Button1_Click", Nothing, EventArgs.Empty)
            Assert.Equal({"You are not in a Sheet Model"}, driver.Messages)
            Assert.Equal("Border A", CellIn("Default"))

            Ustation.Ustation.Run("model active Sheet2")
            ' With Sheet2 active, only that sheet's border is swapped.
            ModalDriver.Call(form, "Button1_Click", Nothing, EventArgs.Empty)
        End Using

        Assert.Equal("Border B", CellIn("Sheet2"))
        Assert.Equal("Border A", CellIn("Sheet1"))
    End Sub

    <Fact>
    Public Sub Browse_ShowsTheActiveCell()
        Ustation.Ustation.Run("active cell Border B")
        Using form As New BriteZa.FrmReplaceCell()
            ModalDriver.Call(form, "Button2_Click", Nothing, EventArgs.Empty)
            Assert.Equal("Border B", ModalDriver.Field(Of TextBox)(form, "_TextBox2").Text)
        End Using
    End Sub
End Class
