Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports CheckBlocks
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The CheckBlocks command typed into acad.exe's dispatch, on a block-library folder made for the process (the
''' library path is read once, when the checker's module is first used): Signs.dwg (STOP, YIELD, OLDSIGN) and
''' Drainage.dwg (InletC, TITLEBLOCK). The menu handlers are called as the menu calls them; file dialogs are answered.
''' </summary>
Public Class CheckBlocksTests
    Implements IDisposable

    ''' <summary>
    ''' Root is one folder per process. The library lies under it, and the shared constructor names
    ''' it in the environment before any test opens the checker.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "cb170-" & Guid.NewGuid().ToString("N"))
    ' The setting is "[PELTELIN2025.C3D.LOCAL]Data\Blocks": the backslashes stay in the name here.
    Private Shared ReadOnly Library As String = Root & "\Data\Blocks"
    ''' <summary>
    ''' Each test instance gets its own folder for the data files and reports it writes, and Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "cb170t-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' One blank drawing is saved once and opened by every session the tests start.
    ''' </summary>
    Private Shared ReadOnly Drawing As String = Path.Combine(Path.GetTempPath(), "cb170-" & Guid.NewGuid().ToString("N") & ".dwg")
    Private Shared ReadOnly Plugin As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CheckBlocks.dll")
    Private Answer As String
    Private Output As StringWriter

    ''' <summary>
    ''' This runs once, before the first test. The library folder, the environment variable and both
    ''' library drawings must exist before the checker's module is first used, because the library
    ''' path is read only then.
    ''' </summary>
    Shared Sub New()
        ' Mono's file dialogs open in the desktop folder and refuse any answer while it is missing.
        Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Desktop"))
        Directory.CreateDirectory(Library)
        Environment.SetEnvironmentVariable("PELTELIN2025.C3D.LOCAL", Root)
        ' Block order matters: the Load test expects each library's names in the order they are
        ' made here, lowercased.
        MakeLibrary("Signs.dwg", "STOP", "YIELD", "OLDSIGN")
        MakeLibrary("Drainage.dwg", "InletC", "TITLEBLOCK")
        ' A new empty database is saved as the drawing that each session's OPEN loads.
        Using db As New Database(True, True)
            db.SaveAs(Drawing, DwgVersion.Current)
        End Using
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>
    ''' Open finds the checker form with Single, so any formMain a test leaves open would make the
    ''' next test's Open fail. Every one is disposed here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.OfType(Of formMain)().ToList()
            f.Dispose()
        Next
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' Each block gets one unit circle at the origin, and the blocks are added in the order given.
    ''' The transaction is committed before SaveAs so the saved file holds them.
    ''' </summary>
    Private Shared Sub MakeLibrary(name As String, ParamArray blocks As String())
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                For Each b In blocks
                    Dim btr As New BlockTableRecord With {.Name = b}
                    bt.Add(btr)
                    btr.AppendEntity(New Circle(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), Autodesk.AutoCAD.Geometry.Vector3d.ZAxis, 1))
                Next
                tr.Commit()
            End Using
            db.SaveAs(Path.Combine(Library, name), DwgVersion.Current)
        End Using
    End Sub

    ''' <summary>
    ''' Answers what the checker opens through acad's driver: message boxes by OK (their text kept), each file dialog
    ''' with Answer (Nothing cancels it), an About box by closing it.
    ''' </summary>
    Private Function Driver() As ModalDriver
        ' The file-dialog answer reads the Answer field when a dialog opens, not when the driver
        ' is built. Menu therefore sets Answer before it calls a handler.
        Return New ModalDriver().OnFileDialog(Function(dialog) Answer).On(Of AboutBox)(Sub(f) f.Close())
    End Function

    ''' <summary>Opens the checker through the command and returns its form.</summary>
    Private Function Open(d As ModalDriver) As formMain
        ' A fresh writer per Open means assertions on Output see only this session's console text.
        Output = New StringWriter()
        ' The session script opens the blank drawing, loads the plugin and types the command, one
        ' per line.
        Dim session As New AcadSession(New StringReader("OPEN " & Drawing & vbLf & "NETLOAD " & Plugin & vbLf & "CheckBlocks"), Output)
        session.Run()
        Assert.Null(session.LastError)
        ' Exactly one checker form must be open after the command. Dispose removes those of
        ' earlier tests.
        Dim form = Application.OpenForms.OfType(Of formMain)().Single()
        Return form
    End Function

    Private Function Menu(form As formMain, handler As String, file As String) As formMain
        ' Nothing makes the driver cancel the dialog, as the About and Exit calls do.
        Answer = file
        ' The dialogs open in the test's folder (Mono's open in the last folder used, which may be gone).
        For Each name In {"OpenFileDialog1", "SaveFileDialog1", "SaveFileDialogBlockLibraries"}
            ' The dialogs are reached by their fields, named with a leading underscore, on the
            ' form.
            ModalDriver.Field(Of FileDialog)(form, "_" & name).InitialDirectory = Dir
        Next
        ' The handler is called with no sender and empty event arguments, as a menu click would
        ' call it.
        ModalDriver.Call(form, handler, Nothing, EventArgs.Empty)
        Return form
    End Function

    Private Function Write(name As String, text As String) As String
        Dim p = Path.Combine(Dir, name)
        File.WriteAllText(p, text)
        Return p
    End Function

    ''' <summary>
    ''' A node's Tag holds its list of rows. Each row's subitem texts are joined by "|", for example
    ''' "Gone|NOSUCH|Signs.dwg|na|R9-9", where "na" stands where no library holds the block.
    ''' </summary>
    Private Shared Function Rows(form As formMain, node As TreeNode) As String()
        Return CType(node.Tag, List(Of ListViewItem)).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
    End Function

    ''' <summary>
    ''' The path is walked one level at a time by exact text, and Single fails if a level has no
    ''' match or several. An empty path returns Nothing.
    ''' </summary>
    Private Shared Function Node(form As formMain, ParamArray path As String()) As TreeNode
        Dim nodes = ModalDriver.Field(Of TreeView)(form, "_TreeView1").Nodes
        Dim n As TreeNode = Nothing
        For Each p In path
            n = nodes.Cast(Of TreeNode)().Single(Function(x) x.Text = p)
            nodes = n.Nodes
        Next
        Return n
    End Function

    ''' <summary>
    ''' Signs data: Stop sign names a block that is in Signs.dwg, Inlet names one found only in
    ''' Drainage.dwg, and Gone names one in no library. Post names YIELD in Signs.dwg, and Post 2
    ''' names POST2, which no library holds.
    ''' </summary>
    Private Const Signs As String =
        "<ApplicationSettings><RootFolder/><ServerRootFolder/><Blocks/><LineType/><AssemblyLayout/><SignPanelApplications/>" &
        "<SignPanels><Class name=""Regulatory"" library=""Signs.dwg"">" &
        "<Panel name=""Stop sign"" block=""STOP"" description=""R1-1""/>" &
        "<Panel name=""Inlet"" block=""InletC"" description=""misplaced""/>" &
        "<Panel name=""Gone"" block=""NOSUCH"" description=""R9-9""/></Class></SignPanels>" &
        "<SignPosts><PayItems library=""Signs.dwg""><PayItem name=""Post"" block=""YIELD"" description=""post""/>" &
        "<PayItem name=""Post 2"" block=""POST2"" description=""post, big""/></PayItems></SignPosts></ApplicationSettings>"

    <Fact>
    Public Sub Load_ReadsEveryLibraryAndTheExceptionList()
        Using d = Driver()
            Dim form = Open(d)
            ' The checker's opening message box is answered OK by the driver, and its text is kept
            ' in Messages.
            Assert.Contains("Open a data file", d.Messages.Single())
        End Using
        ' The module's shared SortedList is keyed by lowercased library file name, so drainage.dwg
        ' sorts before signs.dwg.
        Dim known = CType(GetType(formMain).Assembly.GetType("CheckBlocks.modMain").GetField("slKnownBlocks").GetValue(Nothing), SortedList)
        Assert.Equal({"drainage.dwg", "signs.dwg"}, known.Keys.Cast(Of String)().ToArray())
        ' Block names are stored lowercased, in the order the library holds them.
        Assert.Equal({"stop", "yield", "oldsign"}, CType(known("signs.dwg"), List(Of String)).ToArray())
        Assert.Contains("Getting block names from Drainage.dwg", Output.ToString())
        Dim exceptions = CType(GetType(formMain).Assembly.GetType("CheckBlocks.modMain").GetField("lstBlockExceptions").GetValue(Nothing), List(Of String))
        Assert.Equal({"TITLEBLOCK"}, exceptions.ToArray())
    End Sub

    <Fact>
    Public Sub OpenSigns_ListsMisplacedAndMissingPanelsPostsAndLibraryBlocksNoSignUses()
        Using d = Driver()
            Dim form = Menu(Open(d), "OpenToolStripMenuItem_Click", Write("Peltelin.Signs.xml", Signs))
            Dim regulatory = Node(form, "Sign Panel Categories", "Regulatory")
            ' Stop sign has no row because STOP is found in the library its class names. Only the
            ' mismatched and missing panels are listed.
            Assert.Equal({"Inlet|InletC|Signs.dwg|drainage.dwg|misplaced", "Gone|NOSUCH|Signs.dwg|na|R9-9"}, Rows(form, regulatory))
            Assert.Equal(System.Drawing.Color.Goldenrod, regulatory.ForeColor)
            ' Post gets no row because YIELD lies in Signs.dwg. POST2 is found nowhere.
            Assert.Equal({"Post 2|POST2|Signs.dwg|na|post, big"}, Rows(form, Node(form, "Sign Panel Categories", "Pay Items Library")))
            ' Reverse compare: blocks of signs.dwg that no panel names.
            Assert.Equal({"yield|yield|signs.dwg|na|na", "oldsign|oldsign|signs.dwg|na|na"}, Rows(form, Node(form, "All Known Sign Blocks", "signs.dwg")))
        End Using
    End Sub

    <Fact>
    Public Sub OpenEntityManagerData_TreesPayItemBlocksNotInTheirLibrary()
        ' The Signs category nests inside Drainage. STOP claims Drainage.dwg but lies in
        ' signs.dwg, and Lost has no BlockLibrary element, so its library column comes out empty.
        Dim db = Write("PayitemDB.xml",
            "<PayitemDatabase Title=""db""><Category Title=""Drainage""><PayItem><Attributes><Id>425-1</Id><Description>INLET</Description>" &
            "<Block>InletC</Block><BlockLibrary>Drainage.dwg</BlockLibrary></Attributes></PayItem>" &
            "<Category Title=""Signs""><PayItem><Attributes><Id>700-1</Id><Description>SIGN</Description><Block>STOP</Block>" &
            "<BlockLibrary>Drainage.dwg</BlockLibrary></Attributes></PayItem><PayItem><Attributes><Id>700-2</Id><Description>NONE</Description>" &
            "<Block>Lost</Block></Attributes></PayItem></Category></Category></PayitemDatabase>")
        Using d = Driver()
            Dim form = Menu(Open(d), "EntityManagerDataToolStripMenuItem_Click", db)
            ' InletC is found in the Drainage.dwg it claims, so the Drainage category lists no
            ' rows.
            Assert.Empty(Rows(form, Node(form, "PELTELIN Entity Manager", "Drainage")))
            Dim signs = Node(form, "PELTELIN Entity Manager", "Drainage", "Signs")
            Assert.Equal({"stop|stop|drainage.dwg|signs.dwg|SIGN", "lost|lost||na|NONE"}, Rows(form, signs))
            Assert.Equal(System.Drawing.Color.Goldenrod, signs.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub OpenDrawSignsCsv_ComparesEachCellLibrary()
        ' After the header line, the CELL LIBRARY line gives signs.cel, which is compared as
        ' signs.dwg, and DESCRIPTION fills the last column of each block row.
        Dim csv = Write("DrawSignPanelCellFile.csv",
            "header" & vbLf & "CELL LIBRARY = C:\Cells\signs.cel" & vbLf & "DESCRIPTION = Regulatory" & vbLf &
            "STOP,Stop sign" & vbLf & "InletC,Inlet" & vbLf & "GONE,Gone" & vbLf)
        Using d = Driver()
            Dim form = Menu(Open(d), "DrawSignsCSVToolStripMenuItem_Click", csv)
            Assert.Equal({"Inlet|InletC|signs.dwg|drainage.dwg|Regulatory", "Gone|GONE|signs.dwg|na|Regulatory"},
                         Rows(form, Node(form, "Draw Sign Cells", "signs.cel")))
        End Using
    End Sub

    <Fact>
    Public Sub AxiomDumpThenSave_WritesTheReportWithoutExceptedBlocks()
        ' Each dump line is path, block and description. " STOP " is trimmed, matches signs.dwg
        ' and gets no row.
        Dim dump = Write("AxiomDump.csv", "C:\Cells\Signs.cel, STOP ,x" & vbLf & "C:\Cells\Signs.cel,InletC,x" & vbLf & "C:\Cells\Signs.cel,GONE,lib" & vbLf)
        Dim report = Path.Combine(Dir, "report.csv")
        Using d = Driver()
            Dim form = Menu(Open(d), "AxiomCellLibDumpCSVToolStripMenuItem_Click", dump)
            Menu(form, "SaveToolStripMenuItem_Click", report)
        End Using
        Dim lines = File.ReadAllLines(report)
        Assert.Contains("inletc,inletc,signs.dwg,drainage.dwg,x", lines)
        Assert.Contains("gone,gone,signs.dwg,na,lib", lines)
        Assert.Contains(",INLETC,,DRAINAGE.DWG, Current", lines)
        ' Library blocks the dump never names, less the exception list's TITLEBLOCK.
        Dim reverse = lines.SkipWhile(Function(l) l <> "Block Name,Block Library").Skip(1).ToArray()
        Assert.Equal({"yield,signs.dwg", "oldsign,signs.dwg"}, reverse)
    End Sub

    <Fact>
    Public Sub OpenSignsThenSave_WritesTheReverseCompare()
        Dim report = Path.Combine(Dir, "signs.csv")
        Using d = Driver()
            Dim form = Menu(Open(d), "OpenToolStripMenuItem_Click", Write("Peltelin.Signs.xml", Signs))
            Menu(form, "SaveToolStripMenuItem_Click", report)
        End Using
        Dim lines = File.ReadAllLines(report)
        Assert.Contains("Gone,NOSUCH,Signs.dwg,na,R9-9", lines)
        ' The comma inside "post, big" comes out as a space, so the description stays one CSV
        ' field.
        Assert.Contains("Post 2,POST2,Signs.dwg,na,post  big", lines)
        Assert.Contains("oldsign,oldsign,signs.dwg,na,na", lines)
    End Sub

    <Fact>
    Public Sub Save_WithNothingOpened_SaysNothingToSave()
        Using d = Driver()
            Dim form = Open(d)
            Menu(form, "SaveToolStripMenuItem_Click", Path.Combine(Dir, "never.csv"))
            ' The last message box comes from Save; no report file is written.
            Assert.Equal("Nothing to save.", d.Messages.Last())
        End Using
        Assert.False(File.Exists(Path.Combine(Dir, "never.csv")))
    End Sub

    <Fact>
    Public Sub ExportBlockLibraries_WritesEveryLibraryAndBlock()
        Dim xml = Path.Combine(Dir, "libraries.xml")
        Using d = Driver()
            Menu(Open(d), "ExportBlockLibrariesToolStripMenuItem_Click", xml)
        End Using
        Dim doc = XDocument.Load(xml)
        ' Libraries come out in the sorted, lowercased key order.
        Assert.Equal({"drainage.dwg", "signs.dwg"}, doc.Root.Elements("Library").Select(Function(l) l.Attribute("Name").Value).ToArray())
        ' The export lists titleblock too; the exception list does not trim it here.
        Assert.Equal({"inletc", "titleblock"}, doc.Root.Elements("Library").First().Descendants("Block").Select(Function(b) b.Attribute("Name").Value).ToArray())
    End Sub

    <Fact>
    Public Sub AxiomDump_SkipsABlankLine()
        ' The empty line between the two records yields no row. STOP is found as named, so only
        ' GONE is listed.
        Dim dump = Write("AxiomDump.csv", "C:\Cells\Signs.cel,GONE,lib" & vbLf & vbLf & "C:\Cells\Signs.cel,STOP,x" & vbLf)
        Using d = Driver()
            Dim form = Menu(Open(d), "AxiomCellLibDumpCSVToolStripMenuItem_Click", dump)
            Assert.Equal({"gone|gone|signs.dwg|na|lib"}, Rows(form, Node(form, "Sign Cells")))
        End Using
    End Sub

    <Fact>
    Public Sub OpenSignsThenSave_ListsTheBlocksOfEachLibraryOnce()
        ' The data names the library "Signs.dwg"; here every block of it is listed, so no reverse-compare row names
        ' "signs.dwg" too.
        Dim allListed = Signs.Replace("<Panel name=""Inlet"" block=""InletC"" description=""misplaced""/>",
                                      "<Panel name=""Yield"" block=""YIELD"" description=""R1-2""/><Panel name=""Old"" block=""OLDSIGN"" description=""old""/>")
        ' Both data sets run in turn, each writing a fresh report. The form is disposed inside the
        ' loop so the second Open finds a single form.
        For Each signsXml As String In {Signs, allListed}
            Dim report = Path.Combine(Dir, Guid.NewGuid().ToString("N") & ".csv")
            Using d = Driver()
                Dim form = Menu(Open(d), "OpenToolStripMenuItem_Click", Write("Peltelin.Signs.xml", signsXml))
                Menu(form, "SaveToolStripMenuItem_Click", report)
                form.Dispose()
            End Using
            ' In either run, exactly one line of the report matches.
            Assert.Single(File.ReadAllLines(report), ",STOP,,SIGNS.DWG, Current")
        Next
    End Sub

    <Fact>
    Public Sub ExportBlockLibraries_KeepsAnAmpersandInNames()
        ' A library is added for this test only and deleted in Finally, so other tests see only
        ' the two shared libraries.
        Dim walls = Path.Combine(Library, "Walls & Rails.dwg")
        MakeLibrary("Walls & Rails.dwg", "RAIL&POST")
        Try
            Dim xml = Path.Combine(Dir, "libraries.xml")
            Using d = Driver()
                Menu(Open(d), "ExportBlockLibrariesToolStripMenuItem_Click", xml)
            End Using
            Dim library = XDocument.Load(xml).Root.Elements("Library").Single(Function(l) l.Attribute("Name").Value = "walls & rails.dwg")
            ' The ampersand survives the XML round trip, coming back as the plain character in
            ' both names.
            Assert.Equal("rail&post", library.Descendants("Block").Single().Attribute("Name").Value)
        Finally
            File.Delete(walls)
        End Try
    End Sub

    <Fact>
    Public Sub AboutAndExit()
        Using d = Driver()
            Dim form = Open(d)
            ' With Nothing as Answer, the About box is closed by the driver and no file dialog is
            ' answered.
            Menu(form, "AboutToolStripMenuItem_Click", Nothing)
            Menu(form, "ExitToolStripMenuItem_Click", Nothing)
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    ''' <summary>acad.exe itself, as the README starts it, with this DLL loaded too to answer the checker's message box:
    ''' the exception list is the one beside the checker's DLL.</summary>
    <Fact>
    Public Sub CheckBlocks_InTheHostProgram_ReadsTheExceptionListBesideTheDll()
        ' acad starts with the drawing opened and both DLLs loaded. The script runs
        ' AnswerCheckBlocks before CheckBlocks, so the driver is in place when the checker's
        ' message box opens.
        Dim output = HostProgram.Run("acad", "AnswerCheckBlocks" & vbLf & "CheckBlocks" & vbLf & "QUIT" & vbLf, Nothing,
                                     "OPEN " & Drawing, "NETLOAD " & Plugin, "NETLOAD " & GetType(CheckBlocksTests).Assembly.Location)
        Assert.Contains("Exception list: TITLEBLOCK", output)
    End Sub
End Class

''' <summary>A command of this DLL for the run in acad.exe: answers the checker's opening message box, printing the
''' exception list the checker has read by then.</summary>
Public Module HostCommands
    ''' <summary>
    ''' The driver is kept in a shared field, not a local, so it outlives the command that made it
    ''' and is still there when CheckBlocks shows its box.
    ''' </summary>
    Private driver As ModalDriver

    <Autodesk.AutoCAD.Runtime.CommandMethod("AnswerCheckBlocks")>
    Public Sub AnswerCheckBlocks()
        driver = New ModalDriver().OnMessageBox(
            Function(text)
                ' The list is read when the box opens, after the checker has filled it.
                Dim list = GetType(formMain).Assembly.GetType("CheckBlocks.modMain").GetField("lstBlockExceptions").GetValue(Nothing)
                Console.WriteLine("Exception list: " & String.Join(",", CType(list, List(Of String))))
                Return DialogResult.OK
            End Function)
    End Sub
End Module
