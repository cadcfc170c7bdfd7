Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports DrawBlockGroupToolCore
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' BlckGrp typed into acad.exe's dispatch over a drawing with a line 0,0-100,0, the pay-item database (HKCU ZalroRa
''' Database\Custom) and block library (PELTELIN2025.C3D.Local\Data\Blocks\signs.dwg: STOP, YIELD) made for the test.
''' Editor prompts the form's handlers raise read the test's queued lines.
''' </summary>
Public Class DrawBlockGroupTests
    Implements IDisposable

    ''' <summary>
    ''' The HKCU key whose "Custom" value holds the pay-item database path. The constructor saves
    ''' the old value and Dispose puts it back or deletes it.
    ''' </summary>
    Private Const DatabaseKey As String = "Software\VB and VBA Program Settings\ZalroRa\Database"
    ''' <summary>
    ''' The per-test folder also serves as the PELTELIN2025.C3D.Local root, so block libraries named
    ''' by bare file name resolve under its Data\Blocks.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "blk059-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Drawing As String
    Private ReadOnly PayItems As String
    ''' <summary>
    ''' Lines the session reads, first in first out. It holds both typed commands and answers to the
    ''' editor prompts the form's handlers raise, so each test enqueues answers just before the step
    ''' that asks for them.
    ''' </summary>
    Private ReadOnly Input As New Queue(Of String)
    Private ReadOnly Output As New StringWriter()
    Private ReadOnly OldCustom As Object
    ''' <summary>
    ''' Both environment values are read when the fields are initialised, before the constructor
    ''' overwrites them, so Dispose can restore the user's settings.
    ''' </summary>
    Private ReadOnly OldLocal As String = Environment.GetEnvironmentVariable("PELTELIN2025.C3D.Local")
    Private ReadOnly OldConfig As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    ''' <summary>
    ''' Set by SaveDrawing and typed as the answer when the form asks for an entity.
    ''' </summary>
    Private LineHandle As String
    Private Shared ReadOnly Plugin As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DrawBlockGroupToolCore.dll")

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "Data", "Blocks"))
        Drawing = Path.Combine(Dir, "site.dwg")
        PayItems = Path.Combine(Dir, "PayitemDB.xml")
        ' The library and drawing are written before the pay-item XML that refers to them.
        SaveLibrary(Path.Combine(Dir, "Data", "Blocks", "signs.dwg"))
        SaveDrawing()
        ' Two pay items name a block in signs.dwg and a layer that SaveDrawing creates. The third
        ' has no block, and the pay-item window leaves it out of its list.
        File.WriteAllText(PayItems,
            "<PayitemDatabase Title=""db""><Category Title=""Signing""><Category Title=""Signs"">" &
            "<PayItem><Attributes><Id>700-1</Id><Description>STOP SIGN</Description><Layer>PAY_Sign</Layer><Block>STOP</Block>" &
            "<BlockLibrary>signs.dwg</BlockLibrary></Attributes></PayItem>" &
            "<PayItem><Attributes><Id>700-2</Id><Description>YIELD SIGN</Description><Layer>PAY_Sign</Layer><Block>YIELD</Block>" &
            "<BlockLibrary>signs.dwg</BlockLibrary></Attributes></PayItem>" &
            "<PayItem><Attributes><Id>700-3</Id><Description>NO BLOCK</Description></Attributes></PayItem>" &
            "</Category></Category></PayitemDatabase>")
        ' CreateSubKey opens the key, or creates it when the user has none.
        Using key = Registry.CurrentUser.CreateSubKey(DatabaseKey)
            OldCustom = key.GetValue("Custom")
            key.SetValue("Custom", PayItems)
        End Using
        Environment.SetEnvironmentVariable("PELTELIN2025.C3D.Local", Dir)
        ' The pay-item window keeps its size under the user's application data (AppSettings): the test's own folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
    End Sub

    ''' <summary>
    ''' Shared state outlives the form. IsWindowRunning and CurveEntity are Shared, so they are
    ''' cleared here or the next test's BlckGrp would inherit them. The pattern test resets
    ''' IsWindowRunning for the same reason before typing BlckGrp again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        DrawBlockGroupTool.Commands.IsWindowRunning = False
        DrawBlockGroupForm.CurveEntity = Nothing
        Using key = Registry.CurrentUser.CreateSubKey(DatabaseKey)
            ' The value is restored to its earlier state. When no "Custom" value existed before,
            ' it is deleted, and False keeps DeleteValue from throwing if it is already gone.
            If OldCustom Is Nothing Then key.DeleteValue("Custom", False) Else key.SetValue("Custom", OldCustom)
        End Using
        Environment.SetEnvironmentVariable("PELTELIN2025.C3D.Local", OldLocal)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", OldConfig)
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' A block library with two definitions, STOP and YIELD, each a unit circle at the origin. The
    ''' pay-item window and the placed references read these block names.
    ''' </summary>
    Private Shared Sub SaveLibrary(file As String)
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                For Each b In {"STOP", "YIELD"}
                    Dim btr As New BlockTableRecord With {.Name = b}
                    bt.Add(btr)
                    btr.AppendEntity(New Circle(Point3d.Origin, Vector3d.ZAxis, 1))
                Next
                tr.Commit()
            End Using
            db.SaveAs(file, DwgVersion.Current)
        End Using
    End Sub

    ''' <summary>
    ''' The line runs along X from 0 to 100. Every position along it therefore equals its X
    ''' coordinate, which the placement assertions compare directly.
    ''' </summary>
    Private Sub SaveDrawing()
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim lt = CType(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
                Dim layer As New LayerTableRecord With {.Name = "PAY_Sign"}
                lt.Add(layer)
                tr.AddNewlyCreatedDBObject(layer, True)
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                Dim line As New Line(New Point3d(0, 0, 0), New Point3d(100, 0, 0))
                ms.AppendEntity(line)
                tr.AddNewlyCreatedDBObject(line, True)
                ' The handle is read after AppendEntity has given the line one in this database.
                ' It is saved with the drawing, so it still names the line after OPEN.
                LineHandle = line.Handle.ToString()
                tr.Commit()
            End Using
            db.SaveAs(Drawing, DwgVersion.Current)
        End Using
    End Sub

    Private Function NextLine() As String
        ' Returns Nothing rather than throwing once every queued line has been read.
        Return If(Input.Count > 0, Input.Dequeue(), Nothing)
    End Function

    ''' <summary>Opens the drawing and types BlckGrp; returns the modeless form it shows.</summary>
    Private Function Open() As DrawBlockGroupForm
        ' The three lines are read by Run in order: open the drawing, load the plug-in, then type
        ' the command.
        For Each l In {"OPEN " & Drawing, "NETLOAD " & Plugin, "BlckGrp"}
            Input.Enqueue(l)
        Next
        Dim session As New AcadSession(AddressOf NextLine, Output)
        Using driver As New ModalDriver()
            ' The driver is active during Run so any message box the command raises is recorded.
            ' The empty check then fails the test on an unexpected box.
            session.Run()
            Assert.Empty(driver.Messages)
        End Using
        Assert.Null(session.LastError)
        ' Single throws unless exactly one window of this kind is open. The form is modeless, so
        ' it is still open after Run returns.
        Return Application.OpenForms.OfType(Of DrawBlockGroupForm)().Single()
    End Function

    Private Shared Function Fld(Of T)(form As Object, name As String) As T
        ' The form's controls are private fields named with a leading underscore, so
        ' "TreeViewPayItems" is looked up as "_TreeViewPayItems".
        Return ModalDriver.Field(Of T)(form, "_" & name)
    End Function

    ''' <summary>Browse for a block: the pay-item window's Signs item, OK (the side's box checked first).</summary>
    Private Sub Browse(form As DrawBlockGroupForm, Optional side As String = "Center", Optional pick As String = "BLOCK - 700-1 - STOP SIGN")
        ' Upstream and Downstream first need their enable box ticked; the field name is built from
        ' the side, as in "CheckboxEnableUpstreamBlock". Center needs no box.
        If side <> "Center" Then Fld(Of CheckBox)(form, "CheckboxEnable" & side & "Block").Checked = True
        Using driver As New ModalDriver()
            ' Any file dialog the window opens is answered with the pay-item XML.
            driver.OnFileDialog(Function(d) PayItems)
            driver.On(Of PayItemDatabaseWindow)(
                Sub(w)
                    Dim tree = Fld(Of TreeView)(w, "TreeViewPayItems")
                    ' Shown by a failed load (its message box is open): the message is the test's failure.
                    If tree.Nodes.Count = 0 Then w.Close() : Return
                    ' The item is looked up under Signing, then Signs, the two nested categories
                    ' of the XML. Single throws unless exactly one item carries the given text.
                    tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = pick)
                    ModalDriver.Call(w, "ButtonOK_Click", Nothing, EventArgs.Empty)
                End Sub)
            ' One handler serves all sides; the side's own browse button is passed as sender.
            ModalDriver.Call(form, "BrowseForBlock_Event", Fld(Of Button)(form, "ButtonBrowseFor" & side & "Block"), EventArgs.Empty)
            Assert.Empty(driver.Messages)
        End Using
    End Sub

    Private Sub SelectLine(form As DrawBlockGroupForm)
        ' The handle is queued first because the click handler prompts for the entity as soon as
        ' it runs.
        Input.Enqueue(LineHandle)
        ModalDriver.Call(form, "ButtonSelectEntity_Click", Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>Draw Block Group; returns the message boxes it showed.</summary>
    Private Function Draw(form As DrawBlockGroupForm) As List(Of String)
        Using driver As New ModalDriver()
            ModalDriver.Call(form, "ButtonDrawBlockGroup_Click", Nothing, EventArgs.Empty)
            Return driver.Messages
        End Using
    End Function

    ''' <summary>
    ''' All block references in model space, read in a transaction that is ended without a commit,
    ''' so nothing is changed.
    ''' </summary>
    Private Function References() As List(Of BlockReference)
        Dim db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
            Return ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().ToList()
        End Using
    End Function

    <Fact>
    Public Sub DrawBlockGroup_PlacesTheCenterBlockAlongTheLineWithItsPayItemData()
        Dim form = Open()
        Browse(form)
        Assert.Equal("STOP", CType(Fld(Of ComboBox)(form, "DropDownCenterBlock").SelectedItem, DataObject.Block).BlockName)
        SelectLine(form)
        Assert.Equal("(0, 0, 0)", Fld(Of TextBox)(form, "TextBoxBeginPoint").Text)
        Assert.Equal("(100, 0, 0)", Fld(Of TextBox)(form, "TextBoxEndPoint").Text)
        Fld(Of TextBox)(form, "TextBoxSpacingAmount").Text = "25"
        Assert.Empty(Draw(form))
        Dim refs = References()
        ' The spacing is 25 along a 100-unit line. Starting at 0 gives 0, 25, 50, 75 and 100, so
        ' both ends get a block.
        Assert.Equal({0.0, 25.0, 50.0, 75.0, 100.0}, refs.Select(Function(r) r.Position.X).OrderBy(Function(x) x).ToArray())
        Assert.All(refs, Sub(r)
                             Assert.Equal("STOP", r.Name)
                             Assert.Equal("PAY_Sign", r.Layer)
                             Dim values = r.XData.AsArray().Select(Function(v) v.Value.ToString()).ToArray()
                             ' The first XData value is the registered application name, which is
                             ' why the RegAppTable check below expects it to exist.
                             Assert.Equal("ZalroRa", values(0))
                             Assert.Contains("PayItem=700-1", values)
                         End Sub)
        Assert.Contains("Blocks Placement Complete.", Output.ToString())
        Dim db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim apps = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
            Assert.True(apps.Has("ZalroRa") AndAlso apps.Has("AeccUiQTOEntityPayItemData") AndAlso apps.Has("AeccUiQTOPayItemFormulaParameters"))
        End Using
    End Sub

    <Fact>
    Public Sub BeginAndEndPoints_ArePickedOntoTheLineAndBoundThePlacement()
        Dim form = Open()
        Browse(form)
        SelectLine(form)
        ' The picked point is 3 off the line; the box shows it projected onto the line as (20, 0,
        ' 0).
        Input.Enqueue("20,3")
        ModalDriver.Call(form, "ButtonSelectBeginPoint_Click", Nothing, EventArgs.Empty)
        Input.Enqueue("80,-2")
        ModalDriver.Call(form, "ButtonSelectEndPoint_Click", Nothing, EventArgs.Empty)
        Assert.Equal("(20, 0, 0)", Fld(Of TextBox)(form, "TextBoxBeginPoint").Text)
        Assert.Equal("(80, 0, 0)", Fld(Of TextBox)(form, "TextBoxEndPoint").Text)
        Fld(Of TextBox)(form, "TextBoxSpacingAmount").Text = "30"
        Assert.Empty(Draw(form))
        ' Placement starts at the begin point 20 and steps by 30 to 50 and 80. The next step, 110,
        ' lies past the end point 80, so it is not placed.
        Assert.Equal({20.0, 50.0, 80.0}, References().Select(Function(r) r.Position.X).OrderBy(Function(x) x).ToArray())
    End Sub

    <Fact>
    Public Sub Offset_PlacesTheBlocksOnTheSidePicked()
        Dim form = Open()
        Browse(form)
        SelectLine(form)
        Fld(Of TextBox)(form, "TextBoxSpacingAmount").Text = "50"
        Fld(Of TextBox)(form, "TextBoxCenterBlockOffset").Text = "5"
        ' The side point is below the line, so an offset of 5 puts every block at Y = -5. Spacing
        ' 50 still gives three blocks, at X = 0, 50 and 100.
        Input.Enqueue("40,-9")
        Assert.Empty(Draw(form))
        Dim refs = References()
        Assert.Equal(3, refs.Count)
        Assert.All(refs, Sub(r) Assert.Equal(-5.0, r.Position.Y, 6))
    End Sub

    <Fact>
    Public Sub UpstreamAndDownstreamBlocks_ArePlacedWithTheCenterBlocks()
        Dim form = Open()
        Browse(form)
        Browse(form, "Upstream", "BLOCK - 700-2 - YIELD SIGN")
        Browse(form, "Downstream", "BLOCK - 700-2 - YIELD SIGN")
        SelectLine(form)
        Fld(Of TextBox)(form, "TextBoxSpacingAmount").Text = "50"
        Fld(Of TextBox)(form, "TextBoxUpstreamBlockSpacing").Text = "5"
        Fld(Of TextBox)(form, "TextBoxDownstreamBlockSpacing").Text = "3"
        Assert.Empty(Draw(form))
        Dim refs = References()
        ' Each center block gets the upstream block 5 after it and the downstream block 3 before it, where the line
        ' has room; the next group starts the spacing amount past the last upstream block.
        Assert.Equal({"STOP@0", "YIELD@5", "YIELD@52", "STOP@55", "YIELD@60"},
                     refs.OrderBy(Function(r) r.Position.X).Select(Function(r) r.Name & "@" & r.Position.X.ToString()).ToArray())
        Assert.All(refs, Sub(r) Assert.Equal(0.0, r.Position.Y, 6))
    End Sub

    <Fact>
    Public Sub Once_AgainstTheLinesDirectionPlacesTheGroupJustifiedOnTheDownstreamBlock()
        Dim form = Open()
        Browse(form)
        Browse(form, "Downstream", "BLOCK - 700-2 - YIELD SIGN")
        SelectLine(form)
        ' Begin at 80 and end at 20: placement runs against the line's own direction.
        Input.Enqueue("80,3")
        ModalDriver.Call(form, "ButtonSelectBeginPoint_Click", Nothing, EventArgs.Empty)
        Input.Enqueue("20,-2")
        ModalDriver.Call(form, "ButtonSelectEndPoint_Click", Nothing, EventArgs.Empty)
        ' "Once" places a single group instead of repeating it at the spacing amount.
        Fld(Of ComboBox)(form, "DropDownSpacing").SelectedItem = "Once"
        Fld(Of ComboBox)(form, "DropDownBlockToJustify").SelectedItem = "Downstream Block"
        Fld(Of TextBox)(form, "TextBoxDownstreamBlockSpacing").Text = "5"
        Assert.Empty(Draw(form))
        ' The downstream block sits on the begin point and the center block 5 further along the travel.
        Assert.Equal({"STOP@75", "YIELD@80"},
                     References().OrderBy(Function(r) r.Position.X).Select(Function(r) r.Name & "@" & r.Position.X.ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub DrawBlockGroup_GivesABlockWithTwoAttributesEachItsLibraryValue()
        ' A library block with attributes A and B, whose placed reference there reads ONE and TWO.
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                Dim btr As New BlockTableRecord With {.Name = "TAGGED"}
                bt.Add(btr)
                btr.AppendEntity(New Circle(Point3d.Origin, Vector3d.ZAxis, 1))
                ' The definitions have no default text. Any ONE or TWO found on the placed blocks
                ' can therefore only come from the reference already placed in the library.
                Dim defs = {New AttributeDefinition With {.Tag = "A"}, New AttributeDefinition With {.Tag = "B"}}
                For Each d In defs
                    btr.AppendEntity(d)
                Next
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                Dim placed As New BlockReference(Point3d.Origin, btr.ObjectId)
                ms.AppendEntity(placed)
                For Each v In {(defs(0), "ONE"), (defs(1), "TWO")}
                    Dim a As New AttributeReference
                    a.SetAttributeFromBlock(v.Item1, placed.BlockTransform)
                    a.TextString = v.Item2
                    placed.AttributeCollection.AppendAttribute(a)
                Next
                tr.Commit()
            End Using
            db.SaveAs(Path.Combine(Dir, "Data", "Blocks", "tagged.dwg"), DwgVersion.Current)
        End Using
        ' The new pay item is spliced inside the Signs category, just before its closing tags, so
        ' Browse finds it under the same two levels of nodes.
        File.WriteAllText(PayItems, File.ReadAllText(PayItems).Replace("</Category></Category>",
            "<PayItem><Attributes><Id>700-4</Id><Description>TAGGED SIGN</Description><Layer>PAY_Sign</Layer><Block>TAGGED</Block>" &
            "<BlockLibrary>tagged.dwg</BlockLibrary></Attributes></PayItem></Category></Category>"))
        Dim form = Open()
        Browse(form, "Center", "BLOCK - 700-4 - TAGGED SIGN")
        SelectLine(form)
        ' A spacing of 100 on the 100-unit line gives exactly two blocks, at 0 and 100.
        Fld(Of TextBox)(form, "TextBoxSpacingAmount").Text = "100"
        Assert.Empty(Draw(form))
        Dim refs = References()
        Assert.Equal(2, refs.Count)
        Dim drawing = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        ' Attribute references are read through their ObjectIds, which needs an open transaction
        ' on the active drawing.
        Using tr = drawing.TransactionManager.StartTransaction()
            Assert.All(refs, Sub(r) Assert.Equal({"A=ONE", "B=TWO"},
                r.AttributeCollection.Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference)).Select(Function(a) a.Tag & "=" & a.TextString).ToArray()))
        End Using
    End Sub

    <Fact>
    Public Sub Draw_ReportsWhatIsMissingAndPlacesNothing()
        Dim form = Open()
        ' The checks run in this order: no entity, then no center block, then zero spacing. Each
        ' Draw shows exactly one box naming the first thing still missing.
        Assert.Contains("There is no object \ alignment selected.", Draw(form).Single())
        SelectLine(form)
        Assert.Contains("There is not center block selected.", Draw(form).Single())
        Browse(form)
        Fld(Of TextBox)(form, "TextBoxSpacingAmount").Text = "0"
        Assert.Contains("Spacing amount cannot be zero.", Draw(form).Single())
        ' None of the three refused draws added a block.
        Assert.Empty(References())
    End Sub

    <Fact>
    Public Sub Pattern_SavedThenLoadedIntoANewWindowRestoresTheBlockAndOffset()
        Dim form = Open()
        Browse(form)
        Fld(Of TextBox)(form, "TextBoxCenterBlockOffset").Text = "2.5"
        Dim file = Path.Combine(Dir, "pattern.xml")
        Using driver As New ModalDriver()
            driver.OnFileDialog(Function(d) file)
            ' The save dialog is answered with the pattern path; the XML written there must name
            ' the center block.
            ModalDriver.Call(form, "btnSavePattern_Click", Nothing, EventArgs.Empty)
        End Using
        Assert.Contains("<BlockName>STOP</BlockName>", IO.File.ReadAllText(file))
        form.Close()
        form.Dispose()
        ' The window is closed and disposed and the Shared flag cleared, so BlckGrp opens a new
        ' form instead of reusing the old one.
        DrawBlockGroupTool.Commands.IsWindowRunning = False
        form = Open()
        Using driver As New ModalDriver()
            driver.OnFileDialog(Function(d) file)
            ModalDriver.Call(form, "btnLoadPattern_Click", Nothing, EventArgs.Empty)
        End Using
        Assert.Equal("STOP", CType(Fld(Of ComboBox)(form, "DropDownCenterBlock").SelectedItem, DataObject.Block).BlockName)
        Assert.Equal("2.5", Fld(Of TextBox)(form, "TextBoxCenterBlockOffset").Text)
        SelectLine(form)
        ' The offset is set back to 0 before drawing; unlike the offset test, no side point is
        ' queued.
        Fld(Of TextBox)(form, "TextBoxCenterBlockOffset").Text = "0"
        Fld(Of TextBox)(form, "TextBoxSpacingAmount").Text = "100"
        Assert.Empty(Draw(form))
        Assert.All(References(), Sub(r) Assert.Contains("PayItem=700-1", r.XData.AsArray().Select(Function(v) v.Value.ToString())))
    End Sub

    <Fact>
    Public Sub PayItemWindow_ListsBlockItemsFiltersThemAndTakesTheSelectedItemsGroup()
        ' Opening the drawing first gives the window an active document.
        Open()
        Using driver As New ModalDriver(), w As New PayItemDatabaseWindow()
            w.Show()
            Dim tree = Fld(Of TreeView)(w, "TreeViewPayItems")
            Dim items = Function() tree.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
            ' The item without a block is not listed.
            Assert.Equal({"BLOCK - 700-1 - STOP SIGN", "BLOCK - 700-2 - YIELD SIGN"}, items())
            ' Lower-case "yield" still finds "YIELD SIGN", so the search ignores case.
            Fld(Of TextBox)(w, "TextBoxSearch").Text = "yield"
            ModalDriver.Call(w, "ButtonSearch_Click", Nothing, EventArgs.Empty)
            Assert.Equal({"BLOCK - 700-2 - YIELD SIGN"}, items())
            ModalDriver.Call(w, "ButtonOK_Click", Nothing, EventArgs.Empty)
            ' OK with nothing selected shows one box and leaves the dialog result unset.
            Assert.Equal({"Nothing selected. Please select a block."}, driver.Messages)
            ' After the search only the YIELD item is left under Signs, so the first node is it.
            tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
            ModalDriver.Call(w, "ButtonOK_Click", Nothing, EventArgs.Empty)
            Assert.Equal(DialogResult.OK, w.DialogResult)
            Assert.Equal({"YIELD"}, w.BlockCollection.Cast(Of DataObject.Block)().Select(Function(b) b.BlockName).ToArray())
            Assert.Equal("700-2", w.SelectedBlock.BlockId)
            ' The XML gives only the bare name signs.dwg; the path is resolved under the
            ' PELTELIN2025.C3D.Local folder's Data\Blocks.
            Assert.Equal(Path.Combine(Dir, "Data\Blocks\signs.dwg"), w.SelectedBlock.BlockLibraryFilePath)
        End Using
    End Sub

    <Fact>
    Public Sub PayItemWindow_AsksForTheDatabaseKeepsItsPathAndListsABrowsedDrawingsBlocks()
        Open()
        Using key = Registry.CurrentUser.CreateSubKey(DatabaseKey)
            ' The database path is removed so the window has to ask for it.
            key.DeleteValue("Custom", False)
        End Using
        Dim library = Path.Combine(Dir, "Data", "Blocks", "signs.dwg")
        Using driver As New ModalDriver(), w As New PayItemDatabaseWindow()
            ' The window's XML open dialog, recognised by a filter starting with "Xml", gets the
            ' pay-item file. Every other dialog gets the block library drawing.
            driver.OnFileDialog(Function(d) If(TypeOf d Is OpenFileDialog AndAlso d.Filter.StartsWith("Xml"), PayItems, library))
            w.Show()
            Using key = Registry.CurrentUser.OpenSubKey(DatabaseKey)
                ' The path chosen in the dialog is written back to the registry value.
                Assert.Equal(PayItems, key.GetValue("Custom"))
            End Using
            Dim tree = Fld(Of TreeView)(w, "TreeViewPayItems")
            Assert.Equal({"Signing"}, tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
            ModalDriver.Call(w, "ButtonBrowse_Click", Nothing, EventArgs.Empty)
            Dim user = tree.Nodes.Cast(Of TreeNode)().Last()
            Assert.Equal("User Defined", user.Text)
            ' The browsed drawing's block definitions are listed under the last root node, "User
            ' Defined", as "BLOCK - " plus the block name.
            Assert.Equal({"BLOCK - STOP", "BLOCK - YIELD"}, user.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
            Assert.Empty(driver.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub BrowsedDrawingsBlock_IsTakenAsTheCenterBlockAndDrawn()
        Dim form = Open()
        Dim library = Path.Combine(Dir, "Data", "Blocks", "signs.dwg")
        Using driver As New ModalDriver()
            ' The pay-item path is still in the registry, so the only dialog answered here is
            ' Browse's, which gets the library drawing.
            driver.OnFileDialog(Function(d) library)
            ' Browse opens a file dialog of its own, so it runs once the pay-item window's turn is over.
            driver.On(Of PayItemDatabaseWindow)(
                Sub(w) w.BeginInvoke(New Action(
                    Sub()
                        ModalDriver.Call(w, "ButtonBrowse_Click", Nothing, EventArgs.Empty)
                        Dim tree = Fld(Of TreeView)(w, "TreeViewPayItems")
                        tree.SelectedNode = tree.Nodes.Cast(Of TreeNode)().Last().Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "BLOCK - YIELD")
                        ModalDriver.Call(w, "ButtonOK_Click", Nothing, EventArgs.Empty)
                        ' A failed OK (its message is the test's failure) leaves the window open.
                        If w.DialogResult <> DialogResult.OK Then w.Close()
                    End Sub)))
            ModalDriver.Call(form, "BrowseForBlock_Event", Fld(Of Button)(form, "ButtonBrowseForCenterBlock"), EventArgs.Empty)
            Assert.Empty(driver.Messages)
        End Using
        Assert.Equal("YIELD", CType(Fld(Of ComboBox)(form, "DropDownCenterBlock").SelectedItem, DataObject.Block).BlockName)
        SelectLine(form)
        Fld(Of TextBox)(form, "TextBoxSpacingAmount").Text = "50"
        Assert.Empty(Draw(form))
        ' Spacing 50 on the 100-unit line gives blocks at 0, 50 and 100.
        Assert.Equal({"YIELD@0", "YIELD@50", "YIELD@100"},
                     References().OrderBy(Function(r) r.Position.X).Select(Function(r) r.Name & "@" & r.Position.X.ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub Information_OpensTheInformationWindowOnce()
        Dim form = Open()
        ModalDriver.Call(form, "ButtonInformation_Click", Nothing, EventArgs.Empty)
        Assert.Single(Application.OpenForms.OfType(Of InformationForm)())
        ' The information button is disabled while its window is open, so a second click cannot
        ' open another.
        Assert.False(Fld(Of Button)(form, "ButtonInformation").Enabled)
    End Sub

    <Fact>
    Public Sub SwitchingDrawings_ResetsTheWindow()
        Dim form = Open()
        Browse(form)
        SelectLine(form)
        Dim other = Path.Combine(Dir, "other.dwg")
        Using db As New Database(True, True)
            db.SaveAs(other, DwgVersion.Current)
        End Using
        ' A second session shares the same input queue and output writer; OPEN switches the active
        ' drawing while the form stays open.
        Dim session As New AcadSession(AddressOf NextLine, Output)
        session.Execute("OPEN " & other)
        ' The selected entity, the center block list and the selection label are all cleared when
        ' the drawing changes.
        Assert.Null(DrawBlockGroupForm.CurveEntity)
        Assert.Equal(0, Fld(Of ComboBox)(form, "DropDownCenterBlock").Items.Count)
        Assert.Equal("", Fld(Of Label)(form, "LabelEntitySelected").Text)
    End Sub
End Class
