Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports BlockUtilities
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The BlockUtilities command typed into acad.exe's dispatch over a drawing with a block LOCAL1, with the settings file
''' beside the DLL pointing BlockPath at a library folder made for the test (Signs.dwg: STOP, YIELD).
''' </summary>
Public Class BlockUtilitiesTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own GUID-named temp folder, so the drawings and library files of one test
    ''' never collide with another's. xUnit builds a new instance for every test, so the constructor
    ''' and Dispose run around each one.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "blk129-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Drawing As String
    ''' <summary>
    ''' Bin is the folder the tests run from, where the plugin DLL and its .config file are expected
    ''' to sit side by side.
    ''' </summary>
    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Plugin As String = Path.Combine(Bin, "BlockUtilities.dll")
    Private ReadOnly ShippedConfig As String

    ''' <summary>
    ''' The order matters: the folders and both drawings must exist, and the config must be
    ''' rewritten, before any test opens the plugin. The plugin reads BlockPath from the config
    ''' beside the DLL.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "Blocks"))
        Drawing = Path.Combine(Dir, "site.dwg")
        Save(Drawing, "LOCAL1")
        Save(Path.Combine(Dir, "Blocks", "Signs.dwg"), "STOP", "YIELD")
        Dim config = Path.Combine(Bin, "BlockUtilities.dll.config")
        ' The shipped config text is kept so Dispose can write it back; otherwise later runs would
        ' see the temp path of a folder that no longer exists.
        ShippedConfig = File.ReadAllText(config)
        ' Only an exact "<value>Blocks</value>" element is replaced. If the shipped config spells
        ' the value differently, the text is written back unchanged and BlockPath keeps whatever
        ' the config already said.
        File.WriteAllText(config, ShippedConfig.Replace("<value>Blocks</value>", "<value>" & Path.Combine(Dir, "Blocks") & "</value>"))
    End Sub

    ''' <summary>
    ''' The config is restored first, then any leftover plugin forms are disposed, and the temp
    ''' folder is deleted last. The delete is recursive, so drawings written during the test go with
    ''' it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(Path.Combine(Bin, "BlockUtilities.dll.config"), ShippedConfig)
        ' ToList snapshots the open forms, because disposing a form removes it from
        ' Application.OpenForms while it is being enumerated.
        For Each f In Application.OpenForms.OfType(Of frmShowBlocks)().ToList()
            f.Dispose()
        Next
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' Writes a new drawing with one block definition per name, each holding a radius-1 circle at
    ''' the origin. Called with no names, it saves a drawing with no user blocks.
    ''' </summary>
    Private Shared Sub Save(file As String, ParamArray blocks As String())
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                For Each b In blocks
                    Dim btr As New BlockTableRecord With {.Name = b}
                    bt.Add(btr)
                    ' The circle is appended after bt.Add, so the record already belongs to the
                    ' database when it receives content.
                    btr.AppendEntity(New Circle(Point3d.Origin, Vector3d.ZAxis, 1))
                Next
                tr.Commit()
            End Using
            db.SaveAs(file, DwgVersion.Current)
        End Using
    End Sub

    ''' <summary>
    ''' A new writer is made on every Open, so assertions on Output only see the command-line text
    ''' of the current session.
    ''' </summary>
    Private Output As StringWriter

    ''' <summary>The test's drawing with blocks LOCAL1 and LOCAL2, a reference of each in model space.</summary>
    Private Sub SaveWithReferences()
        ' Overwrites the drawing the constructor saved, so a test must call this before Open for
        ' the plugin to see LOCAL2 and the references.
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                For Each b In {"LOCAL1", "LOCAL2"}
                    Dim btr As New BlockTableRecord With {.Name = b}
                    bt.Add(btr)
                    btr.AppendEntity(New Circle(Point3d.Origin, Vector3d.ZAxis, 1))
                    ' Each block gets exactly one reference in model space, both at (5,5,0). That
                    ' gives the erase test one reference to count and the pick test one id to
                    ' find.
                    ms.AppendEntity(New BlockReference(New Point3d(5, 5, 0), btr.ObjectId))
                Next
                tr.Commit()
            End Using
            db.SaveAs(Drawing, DwgVersion.Current)
        End Using
    End Sub

    ''' <summary>
    ''' Feeds three command lines to the host dispatch in order: open the test drawing, load the
    ''' plugin, run BlockUtilities. Single fails the test unless exactly one frmShowBlocks is left
    ''' open.
    ''' </summary>
    Private Function Open() As frmShowBlocks
        Output = New StringWriter()
        Dim session As New AcadSession(New StringReader("OPEN " & Drawing & vbLf & "NETLOAD " & Plugin & vbLf & "BlockUtilities"), Output)
        session.Run()
        ' A non-null LastError means one of the three commands failed inside the session.
        Assert.Null(session.LastError)
        Return Application.OpenForms.OfType(Of frmShowBlocks)().Single()
    End Function

    ''' <summary>
    ''' Reads the private list view by its field name and returns each row's first column text, the
    ''' block name, in display order.
    ''' </summary>
    Private Shared Function Names(form As frmShowBlocks) As String()
        Return ModalDriver.Field(Of ListView)(form, "_ListViewBlockLibrary").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub Load_ListsTheDrawingsBlocksThenALibrarysBlocks()
        Dim form = Open()
        Dim combo = ModalDriver.Field(Of ToolStripComboBox)(form, "_ToolStripComboBoxBlockLibraries")
        ' There are two combo entries: the open drawing, and Signs.dwg, the one library file in
        ' the test's Blocks folder.
        Assert.Equal(2, combo.Items.Count)
        Assert.Equal({"LOCAL1"}, Names(form))
        Assert.Equal("Display Blocks - " & Drawing, form.Text)
        ' Changing SelectedIndex reloads the list from the library drawing and retitles the form
        ' with that file's path.
        combo.SelectedIndex = 1
        Assert.Equal({"STOP", "YIELD"}, Names(form))
        Assert.Equal("Display Blocks - " & Path.Combine(Dir, "Blocks", "Signs.dwg"), form.Text)
        Dim lv = ModalDriver.Field(Of ListView)(form, "_ListViewBlockLibrary")
        Assert.False(lv.LabelEdit)
        ' Checks all six column texts of the first row exactly: the name STOP followed by the five
        ' property texts the form fills in.
        Assert.Equal({"STOP", "NotApplicable", "Any", "False", "Graphics", "Graphics"}, lv.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray())
    End Sub

    <Fact>
    Public Sub CopyLocal_CopiesTheCheckedLibraryBlocksIntoTheDrawing()
        Dim form = Open()
        ModalDriver.Field(Of ToolStripComboBox)(form, "_ToolStripComboBoxBlockLibraries").SelectedIndex = 1
        ' With nothing checked, the first click must only print the warning and copy nothing.
        ModalDriver.Call(form, "ToolStripMenuItemCopyLocal_Click", Nothing, EventArgs.Empty)
        Assert.Contains("** No Blocks checked to process!", Output.ToString())
        Dim lv = ModalDriver.Field(Of ListView)(form, "_ListViewBlockLibrary")
        ' Items(1) is YIELD, since the library list shows STOP and then YIELD.
        lv.Items(1).Checked = True
        ModalDriver.Call(form, "ToolStripMenuItemCopyLocal_Click", Nothing, EventArgs.Empty)
        Assert.Contains("Copied Block named YIELD", Output.ToString())
        ' The active document's database is checked directly, so the assertions cover the real
        ' copy into the drawing and not just the list view.
        Dim active = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = active.TransactionManager.StartTransaction()
            Dim bt = CType(tr.GetObject(active.BlockTableId, OpenMode.ForRead), BlockTable)
            Assert.True(bt.Has("YIELD"))
            ' STOP was left unchecked, so it must not arrive, and the drawing's own LOCAL1 must
            ' survive the copy.
            Assert.False(bt.Has("STOP"))
            Assert.True(bt.Has("LOCAL1"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteChecked_ErasesTheBlocksAndTheirReferences()
        SaveWithReferences()
        Dim form = Open()
        Dim lv = ModalDriver.Field(Of ListView)(form, "_ListViewBlockLibrary")
        ' The row is found by name, so the test does not depend on the order of LOCAL1 and LOCAL2
        ' in the list.
        lv.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "LOCAL1").Checked = True
        ModalDriver.Call(form, "ToolStripMenuItemRemoveChecked_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"LOCAL2"}, Names(form))
        ' One reference was removed, matching the single LOCAL1 reference that SaveWithReferences
        ' placed.
        Assert.Contains("Block References = 1 removed.", Output.ToString())
        Dim active = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = active.TransactionManager.StartTransaction()
            Dim bt = CType(tr.GetObject(active.BlockTableId, OpenMode.ForRead), BlockTable)
            Assert.False(bt.Has("LOCAL1"))
            Assert.True(bt.Has("LOCAL2"))
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(active), OpenMode.ForRead), BlockTableRecord)
            ' After the erase, model space must hold only the LOCAL2 reference. The cast would
            ' fail if anything other than a block reference remained.
            Assert.Equal({"LOCAL2"}, ms.Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).Name).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SelectGraphics_ChecksTheBlocksOfThePickfirstReferences()
        SaveWithReferences()
        Dim form = Open()
        Dim ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim active = ed.Document.Database
        Dim picked As ObjectId
        Using tr = active.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(active), OpenMode.ForRead), BlockTableRecord)
            ' Finds the id of the LOCAL2 reference so it can be placed in the pickfirst set.
            picked = ms.Cast(Of ObjectId)().Single(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).Name = "LOCAL2")
        End Using
        ' Puts the LOCAL2 reference into the pickfirst set that the menu handler reads.
        ed.SetImpliedSelection({picked})
        ModalDriver.Call(form, "SelectGraphicsToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Dim lv = ModalDriver.Field(Of ListView)(form, "_ListViewBlockLibrary")
        ' The handler checks and selects the row of each picked reference's block, and also
        ' switches the list to Details view.
        Assert.Equal({"LOCAL2"}, lv.CheckedItems.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        Assert.Equal({"LOCAL2"}, lv.SelectedItems.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        Assert.Equal(View.Details, lv.View)
        ' The handler must clear the pickfirst set, so SelectImplied afterwards reports an Error
        ' status.
        Assert.Equal(PromptStatus.Error, ed.SelectImplied().Status)
    End Sub

    <Fact>
    Public Sub EditSelected_SetsScaleAndRotationOfTheCheckedBlocks()
        Dim form = Open()
        ' With no block checked, the handler prints the warning and opens no dialog.
        ModalDriver.Call(form, "ToolStripMenuItemEditBlocks_Click", Nothing, EventArgs.Empty)
        Assert.Contains("** No Blocks checked to process!", Output.ToString())
        ModalDriver.Field(Of ToolStripComboBox)(form, "_ToolStripComboBoxBlockLibraries").SelectedIndex = 1
        Dim lv = ModalDriver.Field(Of ListView)(form, "_ListViewBlockLibrary")
        lv.Items(0).Checked = True
        lv.Items(1).Checked = True
        ' ModalDriver acts on frmEditBlocks once it shows and runs the lambda on it. The Using
        ' block keeps that hook in place only while the handler call runs.
        Using d = New ModalDriver().On(Of frmEditBlocks)(
            Sub(f)
                ModalDriver.Field(Of CheckBox)(f, "_CheckBoxScale").Checked = True
                ModalDriver.Field(Of TextBox)(f, "_TextBoxScale").Text = "2.5"
                ModalDriver.Field(Of CheckBox)(f, "_CheckBoxRotation").Checked = True
                ModalDriver.Field(Of TextBox)(f, "_TextBoxRotation").Text = "45"
                ' Clicking OK with both boxes ticked applies scale 2.5 and rotation 45 to every
                ' checked row.
                ModalDriver.Call(f, "ButtonOK_Click", Nothing, EventArgs.Empty)
            End Sub)
            ModalDriver.Call(form, "ToolStripMenuItemEditBlocks_Click", Nothing, EventArgs.Empty)
        End Using
        ' Both rows were checked, so each must show scale and rotation with four decimals, in
        ' sub-items 4 and 5.
        For Each item As ListViewItem In lv.Items
            Assert.Equal("2.5000", item.SubItems(4).Text)
            Assert.Equal("45.0000", item.SubItems(5).Text)
        Next
    End Sub

    <Fact>
    Public Sub ConvertSelected_RedefinesTheBlockFromItsScaledReferenceAndErasesTheReference()
        SaveWithReferences()
        Dim form = Open()
        Dim lv = ModalDriver.Field(Of ListView)(form, "_ListViewBlockLibrary")
        Dim local1 = lv.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "LOCAL1")
        local1.Checked = True
        ' The scale column text is set directly to 2.0000, and the convert handler reads the scale
        ' from this row.
        local1.SubItems(4).Text = "2.0000"
        ModalDriver.Call(form, "ToolStripMenuItemConvert_Click", Nothing, EventArgs.Empty)
        Dim active = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = active.TransactionManager.StartTransaction()
            Dim bt = CType(tr.GetObject(active.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim def = CType(tr.GetObject(bt("LOCAL1"), OpenMode.ForRead), BlockTableRecord)
            Dim circle = CType(tr.GetObject(def.Cast(Of ObjectId)().Single(), OpenMode.ForRead), Circle)
            ' The definition's only circle had radius 1, so after conversion at scale 2 its radius
            ' must be 2, compared to six decimal places.
            Assert.Equal(2.0, circle.Radius, 6)
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(active), OpenMode.ForRead), BlockTableRecord)
            ' The LOCAL1 reference used for the redefinition is erased, leaving only LOCAL2 in
            ' model space.
            Assert.Equal({"LOCAL2"}, ms.Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).Name).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SelectAll_Inverse_ClearChecked()
        Dim form = Open()
        ModalDriver.Field(Of ToolStripComboBox)(form, "_ToolStripComboBoxBlockLibraries").SelectedIndex = 1
        Dim lv = ModalDriver.Field(Of ListView)(form, "_ListViewBlockLibrary")
        ' Select all marks both library rows as selected.
        ModalDriver.Call(form, "SelectAllToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.Equal(2, lv.SelectedItems.Count)
        ' Deselecting STOP leaves only YIELD selected, so inverting the selection leaves only
        ' STOP.
        lv.Items(0).Selected = False
        ModalDriver.Call(form, "InverseSelectionToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"STOP"}, lv.SelectedItems.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        lv.Items(1).Checked = True
        ' Clear checked must empty both the checked rows and the selected rows, even though only
        ' one row was checked.
        ModalDriver.Call(form, "ToolStripMenuItemClearChecked_Click", Nothing, EventArgs.Empty)
        Assert.Empty(lv.CheckedItems)
        Assert.Empty(lv.SelectedItems)
    End Sub

    ''' <summary>acad.exe itself, as the README starts it: BlockPath comes from the config beside the DLL.</summary>
    <Fact>
    Public Sub BlockUtilities_InTheHostProgram_ReadsBlockPathFromTheConfigBesideTheDll()
        ' Starts the host program with the drawing-open and plugin-load commands, then types
        ' BlockUtilities and QUIT. BlockPath again comes from the rewritten config.
        Dim output = HostProgram.Run("acad", "BlockUtilities" & vbLf & "QUIT" & vbLf, Nothing, "OPEN " & Drawing, "NETLOAD " & Plugin)
        ' The drawing holds one block, LOCAL1, so the message counts 1 definition.
        Assert.Contains("Displaying 1 block definitions from " & Drawing, output)
    End Sub
End Class
