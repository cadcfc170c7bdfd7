Imports System.IO
Imports Bentley.Host
Imports Ustation
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in loaded through ustation.exe's dispatch and its border form's handlers, on sheet files holding an old
''' title block, copyright and PDF mark (cells of a library made for the tests) where the 11x17 Roadway steps look.
''' </summary>
Public Class ReplaceCellsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own GUID-named folder, deleted in Dispose.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "aldato-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly library As String = Path.Combine(dir, "borders.cel")

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' Reset clears host state left by an earlier test before the library and sheets are built.
        Ustation.Ustation.Reset()
        ' Each model of the library serves as a cell: three old ones to delete, and the border and
        ' title that Replaced names as the expected result.
        Ustation.Ustation.Run("file new """ & library & """",
            "model create ""Old Title""", "place line 0,0 0.02,0",
            "model create Copyright", "place line 0,0 0.02,0",
            "model create PDF", "place line 0,0 0.02,0",
            "model create ""11x17 Sheet Border""", "place line 0,0 1.4,0", "place line 0,0 0,0.9",
            "model create ""Roadway Sheet Number Title""", "place line 0,0 0.1,0", "file save")
        ' Two identical sheet files, so the batch tests have more than one file to open.
        MakeSheetFile(Path.Combine(dir, "sheet01.dgn"))
        MakeSheetFile(Path.Combine(dir, "sheet02.dgn"))
        ' sheet01 is the active file when each test starts.
        Ustation.Ustation.Run("file open """ & Path.Combine(dir, "sheet01.dgn") & """")
    End Sub

    ''' <summary>The first model a sheet with the three old cells; a design model holding an old title too.</summary>
    Private Sub MakeSheetFile(file As String)
        ' The Default model is made a sheet holding the three old cells. A Design model gets an
        ' Old Title too, which must survive, and Default is made active again before saving.
        Ustation.Ustation.Run("file new """ & file & """", "model type Sheet", "attach library """ & library & """",
            "active cell Old Title", "place cell", "point absolute 0.04,0.004", "reset",
            "active cell Copyright", "place cell", "point absolute 0.55,0.028", "reset",
            "active cell PDF", "place cell", "point absolute 1.13,0.032", "reset",
            "model create Design", "active cell Old Title", "place cell", "point absolute 0.04,0.004", "reset",
            "model active Default", "file save")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The list is copied before closing, because closing removes forms from OpenForms.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
        Ustation.Ustation.Reset()
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function Cells(design As DesignData, model As String) As String()
        ' Names are sorted ordinally, so the comparison does not depend on placement order;
        ' Replaced is already in that order, since "1" sorts before "R".
        Return design.FindModel(model).Elements.Where(Function(e) e.Type = "Cell").Select(Function(e) e.Values("name")).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
    End Function

    Private Shared ReadOnly Replaced As String() = {"11x17 Sheet Border", "Roadway Sheet Number Title"}

    <Fact>
    Public Sub Load_ClearsTheActiveCellAndListsTheFolderDesignFiles()
        ' PDF is made the active cell first, so clearing it on load can be seen.
        Dim output As String = Ustation.Ustation.Run("active cell PDF", "mdl load AldaTo")

        Assert.Contains("> active scale = 1", output)
        Assert.Equal("", ActiveSettings.CellName)
        ' Loading opens exactly one replace form, and Single fails on none or on two.
        Dim form As AldaTo.FrmReplaceCells = Application.OpenForms.OfType(Of AldaTo.FrmReplaceCells)().Single()
        ' Field reads the form's private control field by name.
        Dim files As ListBox = ModalDriver.Field(Of ListBox)(form, "_ListBox1")
        ' Only the two .dgn sheets are listed; the library file in the same folder is not.
        Assert.Equal({"sheet01.dgn", "sheet02.dgn"}, files.Items.Cast(Of String)().Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        ' The folder text ends with a backslash.
        Assert.Equal(dir & "\", ModalDriver.Field(Of TextBox)(form, "_TextBox2").Text)
    End Sub

    <Fact>
    Public Sub PictureButtonsAndDragDrop_MoveFilesBetweenTheLists_AndAskForASelection()
        Ustation.Ustation.Run("mdl load AldaTo")
        Dim form As AldaTo.FrmReplaceCells = Application.OpenForms.OfType(Of AldaTo.FrmReplaceCells)().Single()
        Dim available As ListBox = ModalDriver.Field(Of ListBox)(form, "_ListBox1")
        Dim toProcess As ListBox = ModalDriver.Field(Of ListBox)(form, "_ListBox2")
        ' The first entry is kept so its move can be tracked across both lists.
        Dim first As Object = available.Items(0)

        available.SelectedIndex = 0
        ' PictureBox1 moves the selection from the available list to the list to process.
        ModalDriver.Call(form, "PictureBox1_Click", Nothing, EventArgs.Empty)
        Assert.Equal({first}, toProcess.Items.Cast(Of Object)().ToArray())
        Assert.DoesNotContain(first, available.Items.Cast(Of Object)())

        toProcess.SelectedIndex = 0
        ' PictureBox2 moves it back, leaving both files available again.
        ModalDriver.Call(form, "PictureBox2_Click", Nothing, EventArgs.Empty)
        Assert.Empty(toProcess.Items)
        Assert.Equal(2, available.Items.Count)

        Using driver As New ModalDriver()
            ' With nothing selected, the handler asks for a sheet; the driver records the message
            ' text.
            ModalDriver.Call(form, "PictureBox2_Click", Nothing, EventArgs.Empty)
            Assert.Equal({"Please select a Sheet"}, driver.Messages)
        End Using

        ' Dropped text is taken as a file entry; only text drags are accepted.
        Dim dropped As New DragEventArgs(New DataObject(DataFormats.Text, "extra.dgn"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        ' The args start with Effect None, so Copy shows that DragEnter set it for text data.
        ModalDriver.Call(form, "ListBox2_DragEnter", toProcess, dropped)
        Assert.Equal(DragDropEffects.Copy, dropped.Effect)
        ' The dropped text becomes a list item as it stands.
        ModalDriver.Call(form, "ListBox2_DragDrop", toProcess, dropped)
        Assert.Equal({"extra.dgn"}, toProcess.Items.Cast(Of Object)().ToArray())
        Dim picture As New DragEventArgs(New DataObject(DataFormats.Bitmap, New Bitmap(1, 1)), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        ModalDriver.Call(form, "ListBox1_DragEnter", available, picture)
        ' The bitmap args start with Effect Copy, so None shows the handler refused the non-text
        ' drag.
        Assert.Equal(DragDropEffects.None, picture.Effect)
    End Sub

    <Fact>
    Public Sub PictureButtons_MoveEverySelectedFile()
        Ustation.Ustation.Run("mdl load AldaTo")
        Dim form As AldaTo.FrmReplaceCells = Application.OpenForms.OfType(Of AldaTo.FrmReplaceCells)().Single()
        Dim available As ListBox = ModalDriver.Field(Of ListBox)(form, "_ListBox1")
        Dim toProcess As ListBox = ModalDriver.Field(Of ListBox)(form, "_ListBox2")
        Dim files As Object() = available.Items.Cast(Of Object)().ToArray()

        ' Selecting both entries checks that every selected item moves, not only the first.
        available.SetSelected(0, True)
        available.SetSelected(1, True)
        ModalDriver.Call(form, "PictureBox1_Click", Nothing, EventArgs.Empty)
        ' The moved files keep their order in the target list.
        Assert.Equal(files, toProcess.Items.Cast(Of Object)().ToArray())
        Assert.Empty(available.Items)

        toProcess.SetSelected(0, True)
        toProcess.SetSelected(1, True)
        ModalDriver.Call(form, "PictureBox2_Click", Nothing, EventArgs.Empty)
        Assert.Equal(files, available.Items.Cast(Of Object)().ToArray())
        Assert.Empty(toProcess.Items)
    End Sub

    <Fact>
    Public Sub ReplaceCurrentFile_DeletesTheOldCellsAndPlacesTheRoadwayBorderOnEverySheet()
        ' The form is built directly, without loading the add-in, and Button5 works on the active
        ' file.
        Using form As New AldaTo.FrmReplaceCells()
            ModalDriver.Call(form, "Button5_Click", Nothing, EventArgs.Empty)
        End Using

        ' Default keeps only the new border and title; all three old cells are gone.
        Assert.Equal(Replaced, Cells(HostRuntime.ActiveDesign, "Default"))
        ' The Design model is not a sheet, so its Old Title is left in place.
        Assert.Equal({"Old Title"}, Cells(HostRuntime.ActiveDesign, "Design"))
        ' No placement tool is left running afterwards.
        Assert.Null(HostRuntime.ActiveTool)
    End Sub

    <Fact>
    Public Sub ReplaceAllSelectedFiles_OpensEachListedFileAndReplacesItsSheetBorder()
        Using form As New AldaTo.FrmReplaceCells()
            Dim toProcess As ListBox = ModalDriver.Field(Of ListBox)(form, "_ListBox2")
            ' Full paths are listed so the handler can open each file.
            toProcess.Items.Add(Path.Combine(dir, "sheet01.dgn"))
            toProcess.Items.Add(Path.Combine(dir, "sheet02.dgn"))
            ModalDriver.Call(form, "Button3_Click", Nothing, EventArgs.Empty)
        End Using

        ' The first file was written when the second was opened; the second is the active file.
        Assert.Equal(Replaced, Cells(DesignFileFormat.Load(Path.Combine(dir, "sheet01.dgn")), "Default"))
        ' Processing ends with the last listed file open.
        Assert.Equal(Path.Combine(dir, "sheet02.dgn"), HostRuntime.ActiveDesign.Path)
        Assert.Equal(Replaced, Cells(HostRuntime.ActiveDesign, "Default"))
    End Sub

    <Fact>
    Public Sub ReplaceAllSelectedFiles_WorksInTheSheetModelActiveWhenTheFileWasSaved()
        Dim file As String = Path.Combine(dir, "sheet03.dgn")
        ' In sheet03, the created model named Sheet is the only sheet and is active when saved;
        ' Default stays an ordinary model.
        Ustation.Ustation.Run("file new """ & file & """", "model create Sheet", "model type Sheet", "attach library """ & library & """",
            "active cell Old Title", "place cell", "point absolute 0.04,0.004", "reset", "file save", "file open """ & Path.Combine(dir, "sheet01.dgn") & """")
        Using form As New AldaTo.FrmReplaceCells()
            ModalDriver.Field(Of ListBox)(form, "_ListBox2").Items.Add(file)
            ModalDriver.Call(form, "Button3_Click", Nothing, EventArgs.Empty)
        End Using

        ' The border goes into the sheet model that was active at save.
        Assert.Equal(Replaced, Cells(HostRuntime.ActiveDesign, "Sheet"))
        ' Default, which is not a sheet, gets nothing.
        Assert.Empty(Cells(HostRuntime.ActiveDesign, "Default"))
    End Sub

    <Fact>
    Public Sub ReplaceAllSelectedFiles_ReplacesTheBorderOnEverySheetModel()
        Dim file As String = Path.Combine(dir, "sheet04.dgn")
        ' sheet04 holds two sheet models, each with an old title, and Default is active at save.
        Ustation.Ustation.Run("file new """ & file & """", "model type Sheet", "attach library """ & library & """",
            "active cell Old Title", "place cell", "point absolute 0.04,0.004", "reset",
            "model create ""Sheet 2""", "model type Sheet", "active cell Old Title", "place cell", "point absolute 0.04,0.004", "reset",
            "model active Default", "file save", "file open """ & Path.Combine(dir, "sheet01.dgn") & """")
        Using form As New AldaTo.FrmReplaceCells()
            ModalDriver.Field(Of ListBox)(form, "_ListBox2").Items.Add(file)
            ModalDriver.Call(form, "Button3_Click", Nothing, EventArgs.Empty)
        End Using

        ' Both sheet models get the new cells, not only the active one.
        Assert.Equal(Replaced, Cells(HostRuntime.ActiveDesign, "Default"))
        Assert.Equal(Replaced, Cells(HostRuntime.ActiveDesign, "Sheet 2"))
    End Sub

    <Fact>
    Public Sub ReplaceSingleBorder_RefusesAModelThatIsNoSheet_And36x72IsNotEnabled()
        ' With the Design model active, Button2 must refuse to run.
        Ustation.Ustation.Run("model active Design")
        Using driver As New ModalDriver(), form As New AldaTo.FrmReplaceCells()
            ModalDriver.Call(form, "Button2_Click", Nothing, EventArgs.Empty)
            ' With the fourth radio button checked, Button3 only reports the function as disabled.
            ModalDriver.Field(Of RadioButton)(form, "_RadioButton4").Checked = True
            ModalDriver.Call(form, "Button3_Click", Nothing, EventArgs.Empty)
            Assert.Equal({"You are not in a Sheet Model", "This Function is Not Enabled"}, driver.Messages)
        End Using
        ' Neither refusal touched the Design model.
        Assert.Equal({"Old Title"}, Cells(HostRuntime.ActiveDesign, "Design"))

        Ustation.Ustation.Run("model active Default")
        Using form As New AldaTo.FrmReplaceCells()
            ' In a sheet model the same button replaces the border.
            ModalDriver.Call(form, "Button2_Click", Nothing, EventArgs.Empty)
        End Using
        Assert.Equal(Replaced, Cells(HostRuntime.ActiveDesign, "Default"))
    End Sub
End Class
