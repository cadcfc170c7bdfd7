Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' The program runs in its own process (ProgramDriver) from a temp copy of its folder holding the
' topic pictures and notes the tests make, with the version keys in the tests' own registry, a
' recording explorer.exe first on PATH and a recording browser under its working folder.
Public Class FrmSupportTests

    ''' <summary>
    ''' Holds what one test's run needs: the copied program's path, the environment handed to
    ''' ProgramDriver.Run, and the log that the recording explorer.exe and browser write to.
    ''' </summary>
    Private Class Setup
        Public Exe As String
        Public Env As Dictionary(Of String, String)
        Public Log As String
        ''' <summary>
        ''' A missing log means nothing was opened, so an empty array is returned instead of a file
        ''' error, and Assert.Single fails on the count. Each line is trimmed so trailing spaces or
        ''' carriage returns cannot break the EndsWith and Equal checks.
        ''' </summary>
        Public Function Opened() As String()
            If Not File.Exists(Log) Then Return New String() {}
            Return File.ReadAllLines(Log).Select(Function(l) l.Trim()).ToArray()
        End Function
    End Class

    ' Three topics: notes for two of them, one with another letter case than its picture.
    Private Shared Function Program(Optional pictures As Boolean = True) As Setup
        ' Each call makes a fresh copy of the program, so pictures and notes from one test never
        ' reach another.
        Dim s As New Setup
        s.Exe = ProgramDriver.CopyProgram("ZennoRio.exe")
        Dim dir = Path.GetDirectoryName(s.Exe)
        If pictures Then
            ' The names hold brackets and parentheses. The load test expects them listed sorted,
            ' upper-cased and without those characters: "Civil[3D].jpg" shows as CIVIL3D and
            ' "Plot(Help).jpg" as PLOTHELP.
            For Each name In {"Plot(Help).jpg", "Annotation.jpg", "Civil[3D].jpg"}
                Using b As New Bitmap(80, 60)
                    b.Save(Path.Combine(dir, name), ImageFormat.Jpeg)
                End Using
            Next
            ' Annotation's notes carry the link used by LinkInNotes_OpensThroughTheShell. The plot
            ' notes are named in upper case, so showing them for "Plot(Help).jpg" proves the
            ' lookup ignores letter case.
            File.WriteAllText(Path.Combine(dir, "Annotation.info"), "Annotation notes https://www.roadsagency.example/annotation")
            File.WriteAllText(Path.Combine(dir, "PLOT(HELP).info"), "Plotting notes")
        End If
        ' The program reads the tests' own registry store, so values set with SetMachineValue are
        ' the ones it finds.
        s.Env = New Dictionary(Of String, String) From {{"MONO_REGISTRY_PATH", ProgramDriver.RegistryPath()}}
        ProgramDriver.TempHome(s.Env)
        Dim bin = ProgramDriver.TempDir("148.bin")
        s.Log = Path.Combine(bin, "opened.txt")
        ' The recording explorer.exe writes one line per launch to the log. Its folder goes first
        ' on PATH, so it is found before any other explorer.exe.
        ProgramDriver.RecordProgram(bin, "explorer.exe", s.Log)
        s.Env("PATH") = bin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")
        ' The working folder is the same recording folder, and the RecordUrl calls below are given
        ' it through this variable.
        s.Env("PWD") = bin
        ' Both key trees are cleared before every run, so a test sees only the version values it
        ' sets itself. The False argument keeps a missing tree from throwing.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Autodesk", False)
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\PELTELIN", False)
        Return s
    End Function

    ' (Mono's list raises no selection event for the item selected before the form is shown, so
    ' the first topic's notes show once a topic is selected: see Selection_ShowsThatTopicsNotes.)
    <Fact>
    Public Sub Load_ListsTopicsSelectsTheFirstAndShowsVersions()
        ' Every test takes this same lock, because the tests share the registry keys that Program
        ' clears, and parallel runs would clear or set them under each other.
        SyncLock GetType(ProgramDriver)
            Dim s = Program()
            ' The expected TextBox2 text joins this build number with the product name taken from
            ' the key path. TextBox3 stays at its label with an empty version, because its tree
            ' was cleared.
            ProgramDriver.SetMachineValue("SOFTWARE\Autodesk\AutoCAD\R24.3\ACAD-7100\ProductInfo\Autodesk Civil 3D 2024\", "BuildVer", "13.6.1781.0")
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "print:LstPick", "print:TextBox2", "print:TextBox3")
            Assert.True(r.ExitCode = 3, r.Output)
            ' Output is split on line feeds and only the LstPick[] lines are kept, in order. The
            ' assertion therefore checks the sort order and that only the first item is marked
            ' selected.
            Dim items = r.Output.Split(ChrW(10)).Where(Function(l) l.StartsWith("LstPick[]=")).Select(Function(l) l.Trim()).ToArray()
            Assert.Equal({"LstPick[]=ANNOTATION (selected)", "LstPick[]=CIVIL3D", "LstPick[]=PLOTHELP"}, items)
            Assert.Equal("Autodesk C3D Version = 13.6.1781.0 Civil 3D 2024", r.Line("TextBox2"))
            Assert.Equal("PELTELIN 2024 Version = ", r.Line("TextBox3"))
        End SyncLock
    End Sub

    ' Without pictures there is no first topic to select: the form opens with an empty list.
    <Fact>
    Public Sub Load_WithoutPictures_OpensWithAnEmptyList()
        SyncLock GetType(ProgramDriver)
            Dim s = Program(pictures:=False)
            ' There is no list text to compare, so the run only has to finish with exit code 3 and
            ' print no ArgumentOutOfRange text.
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "print:TextBox2")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.DoesNotContain("ArgumentOutOfRange", r.Output)
        End SyncLock
    End Sub

    ' Selecting a topic shows its notes (found whatever the letter case), or nothing.
    <Fact>
    Public Sub Selection_ShowsThatTopicsNotes()
        SyncLock GetType(ProgramDriver)
            Dim s = Program()
            ' In the sorted list, index 2 is PLOTHELP, whose notes are found despite the
            ' upper-case file name. Index 1 is CIVIL3D, which has no notes, so the box must be
            ' emptied rather than keep the plot notes.
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "select:LstPick=2", "print:RichTextBox1", "select:LstPick=1", "print:RichTextBox1")
            Assert.True(r.ExitCode = 3, r.Output)
            Dim notes = r.Output.Split(ChrW(10)).Where(Function(l) l.StartsWith("RichTextBox1=")).Select(Function(l) l.Trim()).ToArray()
            Assert.Equal({"RichTextBox1=Plotting notes", "RichTextBox1="}, notes)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The link handler is called directly with the link from the notes. The wait gives the
    ''' launched process time to write its log line before the log is read.
    ''' </summary>
    <Fact>
    Public Sub LinkInNotes_OpensThroughTheShell()
        SyncLock GetType(ProgramDriver)
            Dim s = Program()
            ProgramDriver.RecordUrl(s.Env("PWD"), "https://www.roadsagency.example/annotation", s.Log)
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "call:RichTextBox1_LinkClicked=https://www.roadsagency.example/annotation", "wait:1000")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Single(s.Opened())
            Assert.EndsWith("https://www.roadsagency.example/annotation", s.Opened()(0))
        End SyncLock
    End Sub

    ' Each link menu item hands its page to explorer.exe (or, for two, to the shell) and closes the
    ' form; NOAA Atlas 14 leaves it open.
    <Theory>
    <InlineData("AASHTOWebsiteToolStripMenuItem", "explorer.exe http://www.transportation.org", True)>
    <InlineData("MUTCDToolStripMenuItem", "explorer.exe http://mutcd.fhwa.dot.gov/", True)>
    <InlineData("SHSMHomePageToolStripMenuItem", "explorer.exe http://mutcd.fhwa.dot.gov/ser-shs_millennium.htm", True)>
    <InlineData("AccessibilityGuidelinesToolStripMenuItem", "explorer.exe https://www.access-board.gov/guidelines-and-standards/buildings-and-sites/about-the-ada-standards/background/adaag", True)>
    <InlineData("ROWAccessabilityGuidelinesToolStripMenuItem", "explorer.exe https://www.access-board.gov/guidelines-and-standards/streets-sidewalks/public-rights-of-way/proposed-rights-of-way-guidelines", True)>
    <InlineData("NOAAATLAS14ToolStripMenuItem", "explorer.exe https://hdsc.nws.noaa.gov/pfds/pfds_map_cont.html", False)>
    <InlineData("FDOTC3DPostedWebinarsToolStripMenuItem", "explorer.exe http://www.roadsagency.example/cadd/downloads/webinars/Posted.shtm#loadSection", True)>
    <InlineData("BRIRINIXHomePageToolStripMenuItem", "explorer.exe http://www.roadsagency.example/cadd/", True)>
    <InlineData("BRIRINIXPublicationsToolStripMenuItem1", "explorer.exe http://www.roadsagency.example/cadd/downloads/publications/publications.shtm", True)>
    <InlineData("PELTELINStandardPlansToolStripMenuItem", "explorer.exe http://www.roadsagency.example/design/standardplans/", True)>
    <InlineData("StateOfFloridaCountyMApsToolStripMenuItem1", "explorer.exe http://www.roadsagency.example/geospatial/countymap.shtm", True)>
    <InlineData("PlansPreparationManualPPMToolStripMenuItem", "explorer.exe https://www.roadsagency.example/roadway/FDM/", True)>
    <InlineData("PELTELINBasisOfEstimatesManualBOEToolStripMenuItem", "explorer.exe https://www.roadsagency.example/programmanagement/estimates/documents/basisofestimatesmanual/boemanual", True)>
    <InlineData("PELTELINTrafficEngineeringAndOperationsOfficeToolStripMenuItem1", "explorer.exe http://www.roadsagency.example/traffic/", True)>
    <InlineData("OfficeOfDesignHomePageToolStripMenuItem1", "explorer.exe http://www.roadsagency.example/design", True)>
    <InlineData("OfficeOfDesignsPublicationListToolStripMenuItem", "explorer.exe http://www.roadsagency.example/design/PublicationsList.shtm", True)>
    <InlineData("CADDGoToMeetingToolStripMenuItem", "explorer.exe http://www.roadsagency.example/cadd/main/gotomeeting.shtm", True)>
    <InlineData("CADDWebSiteToolStripMenuItem", "explorer.exe https://www.roadsagency.example/cadd/", True)>
    <InlineData("CADDProductionCriteriaHandbookCPCHToolStripMenuItem", "http://www.roadsagency.example/cadd/downloads/publications/CADDManual/default.shtm", True)>
    <InlineData("PELTELINCivil3DWorkFlowsToolStripMenuItem", "https://www.youtube.com/channel/EXAMPLE_CHANNEL_ID", True)>
    Public Sub LinkMenuItem_OpensItsPage(item As String, opened As String, closes As Boolean)
        SyncLock GetType(ProgramDriver)
            Dim s = Program()
            ' Expected texts without the explorer.exe prefix are opened through the shell, so the
            ' recording browser is registered for that exact address. The others are caught by the
            ' explorer.exe on PATH.
            If Not opened.StartsWith("explorer.exe") Then ProgramDriver.RecordUrl(s.Env("PWD"), opened, s.Log)
            ' IsDisposed is printed after the wait and compared with closes.ToString(), i.e.
            ' "True" or "False". The NOAA row expects "False".
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:" & item, "wait:800", "print:IsDisposed")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Single(s.Opened())
            Assert.EndsWith(opened, s.Opened()(0))
            Assert.Equal(closes.ToString(), r.Line("IsDisposed"))
        End SyncLock
    End Sub

    ''' <summary>
    ''' The expected entry lower-cases the program's folder, so the test requires the folder to
    ''' reach explorer.exe in lower case.
    ''' </summary>
    <Fact>
    Public Sub ExploreInstallDirectory_OpensTheProgramsFolder()
        SyncLock GetType(ProgramDriver)
            Dim s = Program()
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:ExploreFDOTC3DInstallDirectoryToolStripMenuItem", "wait:800")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Equal({"explorer.exe " & Path.GetDirectoryName(s.Exe).ToLower()}, s.Opened())
        End SyncLock
    End Sub

    ''' <summary>
    ''' The test only reads the driver's "Mail to" line, and the two Contains checks leave the
    ''' middle of the subject free. The form must be disposed after the click.
    ''' </summary>
    <Fact>
    Public Sub EmailCADDSupport_MakesTheMailAndCloses()
        SyncLock GetType(ProgramDriver)
            Dim s = Program()
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:EmailCADDSupportToolStripMenuItem", "print:IsDisposed")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Contains("Mail to: cadd.support@roadsagency.example | Subject: Civil 3D 2020 ", r.Output)
            Assert.Contains(" CADD Support Request", r.Output)
            Assert.Equal("True", r.Line("IsDisposed"))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only the start of the phrase after the driver's "Speak:" marker is checked.
    ''' </summary>
    <Fact>
    Public Sub PictureClick_SpeaksThePhrase()
        SyncLock GetType(ProgramDriver)
            Dim s = Program()
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:PictureBox1")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Contains("Speak: Regional Roads Agency, - Production Support Office - CAD ", r.Output)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Every other test expects exit code 3. Here exit code 0 and no "DRIVER DONE" line show that
    ''' the process ended before the driver's script finished.
    ''' </summary>
    <Fact>
    Public Sub Exit_EndsTheProgram()
        SyncLock GetType(ProgramDriver)
            Dim s = Program()
            Dim r = ProgramDriver.Run(s.Exe, s.Env, 60000, "click:cmdExit")
            Assert.True(r.ExitCode = 0, r.Output)
            Assert.DoesNotContain("DRIVER DONE", r.Output)
        End SyncLock
    End Sub
End Class
