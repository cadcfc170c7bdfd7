Imports System.IO
Imports Xunit

' The program runs in its own process (ProgramDriver) from a temp copy of its folder, under a temp
' home (its command file goes to the user's application data folder there).
Public Class FormMainTests

    ''' <summary>
    ''' String.Format fills {0} with the body; two files built from the same body have the same
    ''' contents, which the Open test relies on for its duplicate check.
    ''' </summary>
    Private Const LandXml As String = "<?xml version=""1.0""?>" & vbLf & "<LandXML version=""1.2"">{0}</LandXML>" & vbLf

    Private Class Setup
        Public Exe As String
        Public Env As New Dictionary(Of String, String)
        Public Home As String
        Public Project As String
        ''' <summary>The user's command file, wherever the program put it under the temp home.</summary>
        Public Function UserData() As String
            ' SingleOrDefault gives Nothing until the program has written the file, and throws if
            ' more than one copy exists under the temp home.
            Return Directory.GetFiles(Home, "Create3DDeliverablesData.xml", SearchOption.AllDirectories).SingleOrDefault()
        End Function
    End Class

    ''' <summary>
    ''' Each test gets its own program copy, temp home and project folder; PELTELIN2024_PROJECTS
    ''' names the project folder, where the folder dialog starts.
    ''' </summary>
    Private Shared Function Program() As Setup
        Dim s As New Setup
        s.Exe = ProgramDriver.CopyProgram("Create3DDeliverables.exe")
        s.Home = ProgramDriver.TempHome(s.Env)
        s.Project = ProgramDriver.TempDir("138.project")
        s.Env("PELTELIN2024_PROJECTS") = s.Project
        Return s
    End Function

    Private Shared Sub Write(path As String, text As String)
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        File.WriteAllText(path, text)
    End Sub

    ''' <summary>
    ''' Rows keeps the output lines that start with the list name plus "[]=" and cuts that prefix
    ''' (list.Length + 3 characters), so "ListViewCommands[]=*.pdf | Plans" gives "*.pdf | Plans".
    ''' </summary>
    Private Shared Function Rows(r As ProgramDriver.Outcome, list As String) As String()
        Return r.Output.Split(ChrW(10)).Where(Function(l) l.StartsWith(list & "[]=")).Select(Function(l) l.Substring(list.Length + 3).Trim()).ToArray()
    End Function

    ' First start: the embedded commands, the platform chosen in the dialog, written as the user's copy.
    <Fact>
    Public Sub Start_FirstRun_LoadsTheEmbeddedCommandsOfTheChosenPlatform()
        Dim s = Program()
        ' No user copy exists yet, so the embedded commands are used; the dialog step answers the
        ' platform question by ticking MicroStation and pressing OK.
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "dialog:Design Platform Type=check:MicroStation;click:ButtonOK",
                                  "print:ToolStripStatusLabel1", "print:ListViewCommands", "print:Text")
        Assert.True(r.ExitCode = 3, r.Output)
        Assert.Equal("Commands read from embedded resource.", r.Line("ToolStripStatusLabel1"))
        ' The columns are source, destination, naming, alternate name, prefix and suffix, followed
        ' by the checked mark.
        Assert.Equal({"*.xml | 3D Deliverables |  |  |  |  (checked)", "*.dgn | 3D Deliverables |  |  |  |  (checked)"}, Rows(r, "ListViewCommands"))
        Assert.Equal("Create 3D Deliverables", r.Line("Text"))
        ' The saved user copy keeps both platform sections, and only the chosen one holds
        ' commands.
        Dim saved = C3DDeliverables.Read(s.UserData())
        Assert.Null(saved.Items.OfType(Of C3DDeliverablesAutoCAD)().Single().Command)
        Assert.Equal(2, saved.Items.OfType(Of C3DDeliverablesMicroStation)().Single().Command.Length)
    End Sub

    ' The user's copy wins over the commands beside the program; those are read (and copied for
    ' the user) only when the user has none.
    <Fact>
    Public Sub Start_ReadsTheUsersCopyElseTheOneBesideTheProgram()
        Dim s = Program()
        ' The command file beside the program is written before the first run, while the user has
        ' no copy.
        Write(Path.Combine(Path.GetDirectoryName(s.Exe), "Create3DDeliverablesData.xml"),
              "<C3DDeliverables><AutoCAD><Command Source=""*.pdf"" Destination=""Plans"" Naming=""P-"" /></AutoCAD></C3DDeliverables>")
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "print:ToolStripStatusLabel1", "print:ListViewCommands")
        Assert.True(r.ExitCode = 3, r.Output)
        Assert.Equal("Commands read from pre-configured data.", r.Line("ToolStripStatusLabel1"))
        Assert.Equal({"*.pdf | Plans | P- |  |  |  (checked)"}, Rows(r, "ListViewCommands"))
        ' The first run copied that file for the user, so UserData now finds it.
        Dim user = s.UserData()
        ' The user copy is overwritten with a different command, and the second run must show that
        ' one and name its path.
        Write(user, "<C3DDeliverables><MicroStation><Command Source=""*.dgn"" Destination=""Models"" Naming="""" /></MicroStation></C3DDeliverables>")
        r = ProgramDriver.Run(s.Exe, s.Env, 60000, "print:ToolStripStatusLabel1", "print:ListViewCommands")
        Assert.Equal("Commands read from " & user & ".", r.Line("ToolStripStatusLabel1"))
        Assert.Equal({"*.dgn | Models |  |  |  |  (checked)"}, Rows(r, "ListViewCommands"))
    End Sub

    ' Open: the folder dialog starts at the project folder from the platform's environment
    ' variable; the Actions tab lists each LandXML and drawing file outside the deliverable folder,
    ' numbers equal names and unchecks files with the same contents. Process Actions copies the
    ' checked ones.
    <Fact>
    Public Sub OpenAndProcessActions_ListAndCopyTheDeliverables()
        Dim s = Program()
        ' Two LandXML files with the same contents in different folders: the second listed one
        ' must be found as a duplicate.
        Write(Path.Combine(s.Project, "EG.xml"), String.Format(LandXml, "<Surfaces/>"))
        Write(Path.Combine(s.Project, "Design", "EG.xml"), String.Format(LandXml, "<Surfaces/>"))
        ' A .xml file that is not LandXML must not be listed.
        Write(Path.Combine(s.Project, "notes.xml"), "<notes/>")
        ' Same name but different contents: both files stay checked, and the second gets a number.
        Write(Path.Combine(s.Project, "Corridor.dwg"), "one")
        Write(Path.Combine(s.Project, "Design", "Corridor.dwg"), "two")
        ' Files already in the deliverable folder are not listed.
        Write(Path.Combine(s.Project, "3D Deliverables", "Old.dwg"), "old")
        ' The folder dialog is confirmed at its start folder, the project folder.
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "dialog:Browse For Folder=ok:", "click:ToolStripMenuItemOpen",
                                  "print:ListViewActions", "print:ToolStripStatusLabel1", "click:ButtonExecuteActions", "print:ListViewResults", "print:ToolStripStatusLabel1")
        Assert.True(r.ExitCode = 3, r.Output)
        Dim dest = Path.Combine(s.Project, "3D Deliverables")
        ' Each action row is cut to its first three columns plus the checked mark, so the asserts
        ' do not depend on the columns after those.
        Dim actions = Rows(r, "ListViewActions").Select(Function(a) String.Join(" | ", a.Split({" | "}, StringSplitOptions.None).Take(3)) & If(a.EndsWith("(checked)"), " (checked)", "")).ToArray()
        ' Trace: Design\EG.xml comes first and gets EG.xml; the root EG.xml gets EG-1.xml, is
        ' marked Yes as a duplicate and is left unchecked; the two Corridor.dwg files get
        ' Corridor.dwg and Corridor-1.dwg and both stay checked.
        Assert.Equal({Path.Combine(s.Project, "Design", "EG.xml") & " | " & Path.Combine(dest, "EG.xml") & " | - (checked)",
                      Path.Combine(s.Project, "EG.xml") & " | " & Path.Combine(dest, "EG-1.xml") & " | Yes",
                      Path.Combine(s.Project, "Design", "Corridor.dwg") & " | " & Path.Combine(dest, "Corridor.dwg") & " | - (checked)",
                      Path.Combine(s.Project, "Corridor.dwg") & " | " & Path.Combine(dest, "Corridor-1.dwg") & " | - (checked)"}, actions)
        Assert.Contains("Duplicate data found. Not checked for copy operation.", r.Output)
        ' Three results match the three checked actions.
        Assert.Equal(3, Rows(r, "ListViewResults").Length)
        ' The status bar is printed twice, so the last status line is the one after processing.
        Assert.EndsWith("ToolStripStatusLabel1=Checked files copied/renamed as shown.", r.Output.Split(ChrW(10)).Last(Function(l) l.StartsWith("ToolStripStatusLabel1=")).Trim())
        ' The Design copy, listed first, got the plain name.
        Assert.Equal("two", File.ReadAllText(Path.Combine(dest, "Corridor.dwg")))
        Assert.Equal("one", File.ReadAllText(Path.Combine(dest, "Corridor-1.dwg")))
        Assert.True(File.Exists(Path.Combine(dest, "EG.xml")))
        Assert.False(File.Exists(Path.Combine(dest, "EG-1.xml")))
    End Sub

    ' A single source (with a folder) finds that pattern and its alternate name (prefix + source +
    ' suffix); the target keeps what the pattern, prefix and suffix leave, after the naming prefix.
    <Fact>
    Public Sub Actions_SingleSourceRenamesWhatThePatternLeaves()
        Dim s = Program()
        ' A first run with no steps just creates the user file, which is then overwritten with the
        ' commands under test.
        ProgramDriver.Run(s.Exe, s.Env, 60000)
        Write(s.UserData(), "<C3DDeliverables><AutoCAD><Command Source=""Surfaces/*Surf.xml"" Destination=""Out"" Naming=""P-"" Prefix=""X_"" Suffix=""_v"" /></AutoCAD></C3DDeliverables>")
        Write(Path.Combine(s.Project, "Surfaces", "EGSurf.xml"), "eg")
        Write(Path.Combine(s.Project, "Surfaces", "X_FGSurf_v.xml"), "fg")
        Write(Path.Combine(s.Project, "Surfaces", "Other.xml"), "other")
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "dialog:Browse For Folder=ok:", "click:ToolStripMenuItemOpen", "print:ListViewCommands", "print:ListViewActions")
        Assert.True(r.ExitCode = 3, r.Output)
        ' The alternate name is prefix + source file pattern + suffix: "X_" + "*Surf.xml" + "_v"
        ' becomes "X_*Surf_v.xml".
        Assert.Equal({"Surfaces/*Surf.xml | Out | P- | X_*Surf_v.xml | X_ | _v (checked)"}, Rows(r, "ListViewCommands"))
        Dim targets = Rows(r, "ListViewActions").Select(Function(a) Path.GetFileName(a.Split({" | "}, StringSplitOptions.None)(1))).ToArray()
        ' EGSurf.xml loses the "Surf.xml" fixed by the pattern, leaving "EG", and X_FGSurf_v.xml
        ' also loses "X_" and "_v", leaving "FG"; the naming prefix "P-" then gives P-EG.xml and
        ' P-FG.xml, while Other.xml matches neither.
        Assert.Equal({"P-EG.xml", "P-FG.xml"}, targets)
    End Sub

    ' Without prefix and suffix a single source still lists its files; a command that fails is
    ' named in the status bar.
    <Fact>
    Public Sub Actions_SingleSourceWithoutPrefixOrSuffixAndAFailingCommand()
        Dim s = Program()
        ProgramDriver.Run(s.Exe, s.Env, 60000)
        Write(s.UserData(), "<C3DDeliverables><AutoCAD><Command Source=""Surfaces/*Surf.xml"" Destination=""Out"" Naming=""P-"" /></AutoCAD></C3DDeliverables>")
        Write(Path.Combine(s.Project, "Surfaces", "EGSurf.xml"), "eg")
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "dialog:Browse For Folder=ok:", "click:ToolStripMenuItemOpen", "print:ListViewActions", "print:ToolStripStatusLabel1")
        Assert.True(r.ExitCode = 3, r.Output)
        Assert.Equal({"P-EG.xml"}, Rows(r, "ListViewActions").Select(Function(a) Path.GetFileName(a.Split({" | "}, StringSplitOptions.None)(1))).ToArray())
        Assert.Equal("Actions up-to-date. Ready to Process Actions.", r.Line("ToolStripStatusLabel1"))
        ' A source of just "x" is the command expected to fail here.
        Write(s.UserData(), "<C3DDeliverables><AutoCAD><Command Source=""x"" Destination=""Out"" Naming="""" /></AutoCAD></C3DDeliverables>")
        r = ProgramDriver.Run(s.Exe, s.Env, 60000, "dialog:Browse For Folder=ok:", "click:ToolStripMenuItemOpen", "print:ToolStripStatusLabel1")
        ' Only the start is checked, because the error text itself can vary.
        Assert.StartsWith("Error(s) occurred. Last error: ", r.Line("ToolStripStatusLabel1"))
    End Sub

    ' A command unchecked after the actions were listed: the Actions tab lists them again when it
    ' is next opened, also by way of the Results tab.
    <Fact>
    Public Sub Actions_AreListedAgainAfterACommandIsUnchecked()
        Dim s = Program()
        ProgramDriver.Run(s.Exe, s.Env, 60000)
        ' Two commands, one for each file type, both writing to Out.
        Write(s.UserData(), "<C3DDeliverables><AutoCAD><Command Source=""*.xml"" Destination=""Out"" Naming="""" /><Command Source=""*.dwg"" Destination=""Out"" Naming="""" /></AutoCAD></C3DDeliverables>")
        Write(Path.Combine(s.Project, "EG.xml"), String.Format(LandXml, "<Surfaces/>"))
        Write(Path.Combine(s.Project, "Corridor.dwg"), "c")
        ' Tabs 0, 2 and 1 are Commands, Results and Actions: the second command (*.dwg) is
        ' unchecked, then Actions is opened by way of Results.
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "dialog:Browse For Folder=ok:", "click:ToolStripMenuItemOpen", "print:ListViewActions",
                                  "select:TabControl1=0", "check:ListViewCommands=1", "select:TabControl1=2", "select:TabControl1=1", "print:ListViewActions")
        Assert.True(r.ExitCode = 3, r.Output)
        Dim names = Rows(r, "ListViewActions").Select(Function(a) Path.GetFileName(a.Split({" | "}, StringSplitOptions.None)(0))).ToArray()
        ' The first listing has both files, and the second listing has only EG.xml.
        Assert.Equal({"EG.xml", "Corridor.dwg", "EG.xml"}, names)
    End Sub

    ' A command file that cannot be written: the program still starts, and Reset says the save failed.
    <Fact>
    Public Sub Reset_TellsWhenTheCommandsCannotBeWritten()
        Dim s = Program()
        ProgramDriver.Run(s.Exe, s.Env, 60000)
        Dim user = s.UserData()
        ' A folder with the file's name takes the place of the command file, so the program cannot
        ' write it.
        File.Delete(user)
        Directory.CreateDirectory(user)
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "print:ToolStripStatusLabel1", "click:ToolStripMenuItemReset", "print:ToolStripStatusLabel1")
        Assert.True(r.ExitCode = 3, r.Output)
        ' Starting still works, and the program falls back on the embedded commands.
        Assert.Contains("ToolStripStatusLabel1=Commands read from embedded resource.", r.Output)
        ' Substring(22) skips "ToolStripStatusLabel1=" (21 characters plus the "=") on the last
        ' status line, the one printed after Reset.
        Assert.Equal("Error writing settings file " & user & ".", r.Output.Split(ChrW(10)).Last(Function(l) l.StartsWith("ToolStripStatusLabel1=")).Trim().Substring(22))
    End Sub

    ' Reset: the embedded commands of the chosen platform replace the user's, and are saved.
    <Fact>
    Public Sub Reset_LoadsTheEmbeddedCommandsOfThePlatformAndSavesThem()
        Dim s = Program()
        ProgramDriver.Run(s.Exe, s.Env, 60000)
        Dim user = s.UserData()
        ' The user copy holds only an AutoCAD command, which Reset must replace.
        Write(user, "<C3DDeliverables><AutoCAD><Command Source=""*.pdf"" Destination=""Plans"" Naming="""" /></AutoCAD></C3DDeliverables>")
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "dialog:Design Platform Type=check:MicroStation;click:ButtonOK",
                                  "click:ToolStripMenuItemReset", "print:ListViewCommands", "print:ToolStripStatusLabel1")
        Assert.True(r.ExitCode = 3, r.Output)
        Assert.Equal({"*.xml | 3D Deliverables |  |  |  |  (checked)", "*.dgn | 3D Deliverables |  |  |  |  (checked)"}, Rows(r, "ListViewCommands"))
        Assert.Equal("Commands written to " & user & ".", r.Line("ToolStripStatusLabel1"))
        Dim saved = C3DDeliverables.Read(user)
        Assert.Null(saved.Items.OfType(Of C3DDeliverablesAutoCAD)().Single().Command)
        ' The second saved MicroStation command is the *.dgn one, in the same order as the list.
        Assert.Equal("*.dgn", saved.Items.OfType(Of C3DDeliverablesMicroStation)().Single().Command(1).Source)
    End Sub

    ' Access opens the command file in notepad; without notepad the status bar says so.
    <Fact>
    Public Sub Access_OpensTheCommandFileInNotepad()
        Dim s = Program()
        Dim bin = ProgramDriver.TempDir("138.bin")
        Dim log = Path.Combine(bin, "opened.txt")
        ' The notepad recorder writes the name it was started as and its argument to the log.
        ProgramDriver.RecordProgram(bin, "notepad.exe", log)
        s.Env("PATH") = bin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:ToolStripMenuItemAccess", "wait:800")
        Assert.True(r.ExitCode = 3, r.Output)
        Assert.Equal("notepad.exe " & s.UserData(), File.ReadAllText(log).Trim())
        ' With the recorder removed, starting notepad fails, and the status bar must report it.
        File.Delete(Path.Combine(bin, "notepad.exe"))
        r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:ToolStripMenuItemAccess", "print:ToolStripStatusLabel1")
        Assert.Equal("Error opening settings file " & s.UserData() & ".", r.Line("ToolStripStatusLabel1"))
    End Sub

    ' Help shows the help page that ships beside the program; without it, a message names the file.
    <Fact>
    Public Sub Help_ShowsTheHelpPage()
        Dim s = Program()
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:ToolStripMenuItemHelpDocument")
        Assert.True(r.ExitCode = 3, r.Output)
        Assert.Contains("DIALOG Help", r.Output)
        Assert.DoesNotContain("Help file not found", r.Output)
        ' The help page is deleted from this test's copy only, so other tests are not affected.
        Dim help = Path.Combine(Path.GetDirectoryName(s.Exe), "Help", "Create3DDeliverables.html")
        File.Delete(help)
        r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:ToolStripMenuItemHelpDocument")
        Assert.Contains("Help file not found, " & help & ".", r.Output)
    End Sub

    <Fact>
    Public Sub About_ShowsTheProgramsNameVersionAndDescription()
        Dim s = Program()
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:ToolStripMenuItemAbout")
        Assert.True(r.ExitCode = 3, r.Output)
        ' The About dialog is printed as one line with " | " between its fields.
        Dim about = r.Output.Split(ChrW(10)).Single(Function(l) l.StartsWith("DIALOG About"))
        Assert.StartsWith("DIALOG About Create 3D Deliverables |", about)
        Assert.Contains("| Version 1.0.0.0 |", about)
        Assert.Contains("Copies the 3D deliverable files of a project", about)
    End Sub

    <Fact>
    Public Sub Exit_ClosesTheProgram()
        Dim s = Program()
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:ToolStripMenuItemExit", "print:IsDisposed")
        ' Exit disposes the form; no exit code is checked here.
        Assert.Equal("True", r.Line("IsDisposed"))
    End Sub

    ' A column heading click sorts the actions by that column, and a second click reverses it.
    <Fact>
    Public Sub ColumnClick_SortsTheActions()
        Dim s = Program()
        ' Three files, each holding its own name, are written out of order.
        For Each name In {"b.dwg", "a.dwg", "c.dwg"}
            Write(Path.Combine(s.Project, name), name)
        Next
        ' The call step runs the column-click handler for column 1 directly, twice, with a print
        ' after each.
        Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "dialog:Browse For Folder=ok:", "click:ToolStripMenuItemOpen",
                                  "call:ListViewActions_ColumnClick=1", "print:ListViewActions", "call:ListViewActions_ColumnClick=1", "print:ListViewActions")
        Assert.True(r.ExitCode = 3, r.Output)
        Dim names = Rows(r, "ListViewActions").Select(Function(a) Path.GetFileName(a.Split({" | "}, StringSplitOptions.None)(0))).ToArray()
        ' The first click sorts ascending and the second reverses it.
        Assert.Equal({"a.dwg", "b.dwg", "c.dwg", "c.dwg", "b.dwg", "a.dwg"}, names)
    End Sub
End Class
