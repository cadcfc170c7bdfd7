Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports Xunit

' The program runs in its own process (ProgramDriver) from its start, under a temp home (its
' LocalApplicationData and ApplicationData folders), with product keys the tests make in a
' registry of their own and recording stand-ins for Explorer and the browser.
Public Class FrmSuperScrubORDTests

    Private Const Exe As String = "WorkspaceDoctor.exe"

    Private Shared Function Env() As Dictionary(Of String, String)
        Dim e As New Dictionary(Of String, String) From {{"MONO_REGISTRY_PATH", ProgramDriver.RegistryPath()}}
        ' DeleteSubKeyTree with False does not throw when the key is absent, so this also works on
        ' a registry that has never held these trees. Every caller holds the SyncLock on
        ' ProgramDriver because these keys are shared by all runs.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Bentley", False)
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\PELTELIN", False)
        ' Both variables start empty, and a test sets a real value after Env only where it needs
        ' one; the form shows an empty variable as "Variable is not set" (TextBox2 in the Load
        ' test).
        e("PELTELIN_ORGANIZATION_2024") = ""
        e("PELTELIN_WORKSETS_2024") = ""
        ' TempHome adds the temp home entries to e, and the tests read the data and config folders
        ' back from XDG_DATA_HOME and XDG_CONFIG_HOME.
        ProgramDriver.TempHome(e)
        Return e
    End Function

    ''' <summary>
    ''' Path.Combine joins the parts, so the last part is the file name and the rest become folders
    ''' created first; each file holds "x" only so that it exists, and the full path comes back for
    ''' later asserts.
    ''' </summary>
    Private Shared Function Touch(ParamArray parts As String()) As String
        Dim p = Path.Combine(parts)
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllText(p, "x")
        Return p
    End Function

    Private Shared Function Lines(path As String) As String()
        ' Carriage returns are dropped and only trailing line feeds are trimmed before the split,
        ' so a final newline gives no empty last element but inner blank lines stay;
        ' "A=1\r\n%endif\r\n" gives {"A=1", "%endif"}.
        Return File.ReadAllText(path).Replace(vbCr, "").TrimEnd(ChrW(10)).Split(ChrW(10))
    End Function

    <Fact>
    Public Sub Load_ShowsVersionsVariablesAndClock()
        ' The lock on the ProgramDriver type is shared with FrmWorkspaceDrTests, so no two tests
        ' change the registry or run a program at the same time.
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            ' Only the version values of two products are seeded; the keys read for the third
            ' product and the connection client stay absent, so those lines show "Not Installed".
            ProgramDriver.SetMachineValue("SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "Version", "10.12.00.4")
            ProgramDriver.SetMachineValue("SOFTWARE\PELTELIN\PELTELIN_CONNECT_2024\", "RELEASE_VERSION", "2024.2")
            e("PELTELIN_ORGANIZATION_2024") = "/cad/PELTELIN/Organization-Civil/"
            ' The wait step comes before the prints so each value is read after the form has
            ' filled it.
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "wait:1500",
                                      "print:TxtORDVersion", "print:TxtMELTARAVersion", "print:TxtCC", "print:txtPELTELIN", "print:TextBox1", "print:TextBox2", "print:Label7")
            ' The output goes in as the failure message, so a wrong exit code shows what the
            ' program printed; 3 is the code these runs are expected to end with.
            Assert.True(r.ExitCode = 3, r.Output)
            ' The spacing inside the expected text is part of the value, so it must match exactly.
            Assert.Equal("ORD Version      =    10.12.00.4", r.Line("TxtORDVersion"))
            Assert.Equal("MELTARA Not Installed", r.Line("TxtMELTARAVersion"))
            Assert.Equal("Connection Client Not Installed", r.Line("TxtCC"))
            Assert.Equal("PELTELIN Version   =    2024.2", r.Line("txtPELTELIN"))
            Assert.Equal("/cad/PELTELIN/Organization-Civil/", r.Line("TextBox1"))
            Assert.Equal("Variable is not set", r.Line("TextBox2"))
            ' Only the date and time pattern is checked, because the value depends on the clock at
            ' run time.
            Assert.Matches(New Regex("^\d\d/\d\d/\d{4} - \d\d:\d\d:\d\d$"), r.Line("Label7"))
        End SyncLock
    End Sub

    ' Every step checked: preference files and per-user folders go, other files stay, and the
    ' program reports the end of the run and closes.
    <Fact>
    Public Sub Run_AllSteps_ClearsPreferencesTempAndUserFoldersThenEnds()
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            ' Per the class comment, these two folders are what the program sees as its
            ' LocalApplicationData and ApplicationData.
            Dim local = e("XDG_DATA_HOME"), app = e("XDG_CONFIG_HOME")
            ' Each Touch puts one file in a place the all-steps run must clear; note that the SUDA
            ' folder is versioned "24.0", not "24.0.0".
            Dim ucf = Touch(local, "Bentley", "OpenRoadsDesigner", "24.0.0", "prefs", "Personal.ucf")
            Dim upf = Touch(local, "Bentley", "View", "24.0.0", "Prefs", "Personal.upf")
            Dim suda = Touch(local, "Bentley", "SUDA", "24.0", "cache.db")
            Dim temp = Touch(local, "Temp", "Bentley", "OpenRoadsDesigner", "t.tmp")
            Dim libs = Touch(app, "Bentley", "EngineeringLibraries", "lib.xml")
            Dim msFolder = Touch(local, "Bentley", "MicroStation", "24.0.0", "x.dat")
            Dim logs = Touch(app, "Phocaz", "Logs", "log.txt")
            ' The file under version 10.0.0 must survive, which shows that the run does not clear
            ' every version folder of the road product.
            Dim keep = Touch(local, "Bentley", "OpenRoadsDesigner", "10.0.0", "keep.cfg")
            ' Select All ticks every step before Clean All runs them.
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "click:cmdSelectAll", "click:cmdCleanAll")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Contains("DIALOG WorkspaceDoctor | Operation Complete", r.Output)
            For Each gone In {ucf, upf, suda, temp, libs, msFolder, logs}
                Assert.False(File.Exists(gone), gone)
            Next
            ' The whole version folder must be gone, not just the file inside it.
            Assert.False(Directory.Exists(Path.Combine(local, "Bentley", "MicroStation", "24.0.0")))
            Assert.True(File.Exists(keep))
        End SyncLock
    End Sub

    ' Only the preference step: the files go, the folders stay, and the form closes without End.
    <Fact>
    Public Sub Run_PreferenceStepOnly_LeavesFoldersAndCloses()
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            Dim local = e("XDG_DATA_HOME")
            ' Both a Personal.ucf and a PELTELIN.upf under prefs folders are expected to go in the
            ' preference step.
            Dim ucf = Touch(local, "Bentley", "Microstation", "24.0.0", "prefs", "Personal.ucf")
            Dim peltelin = Touch(local, "Bentley", "OpenRoadsDesigner", "24.0.0", "prefs", "PELTELIN.upf")
            Dim suda = Touch(local, "Bentley", "SUDA", "24.0", "cache.db")
            ' Ticking only CheckBox2 selects the preference step alone.
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "check:CheckBox2", "click:cmdCleanAll")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.False(File.Exists(ucf))
            Assert.False(File.Exists(peltelin))
            ' The SUDA cache stays, which shows that no other step ran.
            Assert.True(File.Exists(suda))
        End SyncLock
    End Sub

    ' Run moves the road product's explorer settings file into its prefs folder.
    <Fact>
    Public Sub Run_MovesTheExplorerSettingsIntoPrefs()
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            Dim local = e("XDG_DATA_HOME")
            ' The settings file sits directly in the version folder, and the test creates no prefs
            ' folder, so the program must create prefs when it moves the file.
            Dim settings = Touch(local, "Bentley", "OpenRoadsDesigner", "24.0.0", "OpenRoads_Imperial.explorer-settings.xml")
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "check:CheckBox2", "click:cmdCleanAll")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.False(File.Exists(settings))
            Assert.True(File.Exists(Path.Combine(local, "Bentley", "OpenRoadsDesigner", "24.0.0", "prefs", "OpenRoads_Imperial.explorer-settings.xml")))
        End SyncLock
    End Sub

    ' Configure Workspace: the per-user product folders go and each product's
    ' ConfigurationSetup.cfg (folder from the registry) points at the organization's parent.
    <Fact>
    Public Sub ConfigureWorkspace_WritesTheOrganizationIntoEachProductCfg()
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            Dim local = e("XDG_DATA_HOME")
            Dim ordUser = Touch(local, "Bentley", "OpenRoadsDesigner", "24.0.0", "x.dat")
            ' The cfg files live in their own temp folder, outside the temp home, and the registry
            ' points the program at them.
            Dim cfgRoot = ProgramDriver.TempDir("137.cfg")
            Dim ordCfg = Touch(cfgRoot, "ORD", "ConfigurationSetup.cfg")
            Dim msCfg = Touch(cfgRoot, "MS", "ConfigurationSetup.cfg")
            ' This file already has the %ifdef block, so only the assignment inside it is expected
            ' to change (see the first assert below).
            File.WriteAllText(ordCfg, "A=1" & vbCrLf & "%ifdef PELTELIN_ORD_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=D:/Old/" & vbCrLf & "%endif" & vbCrLf)
            ' This file has only a bare assignment; the expected result below blanks it, adds a
            ' blank line and a new %ifdef block, and keeps the old value as a comment after
            ' %endif.
            File.WriteAllText(msCfg, "_USTN_CUSTOM_CONFIGURATION=D:/Old/" & vbCrLf)
            ' ConfigurationPath holds the folder, ending in "/", where the program looks for
            ' ConfigurationSetup.cfg.
            ProgramDriver.SetMachineValue("SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "ConfigurationPath", Path.Combine(cfgRoot, "ORD") & "/")
            ProgramDriver.SetMachineValue("SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Path.Combine(cfgRoot, "MS") & "/")
            ' The backslash path "C:\CAD\PELTELIN\Organization-Civil\" is expected in the cfg
            ' files as "C:/CAD/PELTELIN/": slashes turned forward and the last folder dropped,
            ' leaving the parent.
            e("PELTELIN_ORGANIZATION_2024") = "C:\CAD\PELTELIN\Organization-Civil\"
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "click:Button1")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Contains("DIALOG", r.Output)
            Assert.Contains("Configuration is Complete", r.Output)
            Assert.False(File.Exists(ordUser))
            Assert.Equal({"A=1", "%ifdef PELTELIN_ORD_APP", "_USTN_CUSTOM_CONFIGURATION=C:/CAD/PELTELIN/", "%endif"}, Lines(ordCfg))
            Assert.Equal({"_USTN_CUSTOM_CONFIGURATION=", "", "%ifdef PELTELIN_MSTN_APP", "_USTN_CUSTOM_CONFIGURATION=C:/CAD/PELTELIN/", "%endif # D:/Old/"}, Lines(msCfg))
        End SyncLock
    End Sub

    ' Without the organization variable the per-user folders still go, but no cfg file is rewritten.
    <Fact>
    Public Sub ConfigureWorkspace_WithoutTheOrganizationLeavesTheCfgAlone()
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            Dim ordUser = Touch(e("XDG_DATA_HOME"), "Bentley", "OpenRoadsDesigner", "24.0.0", "x.dat")
            Dim msCfg = Touch(ProgramDriver.TempDir("137.cfg"), "MS", "ConfigurationSetup.cfg")
            File.WriteAllText(msCfg, "_USTN_CUSTOM_CONFIGURATION=D:/Old/" & vbCrLf)
            ' Only the second product's key is set, and it points at a file that must not be
            ' rewritten, because the organization variable is empty.
            ProgramDriver.SetMachineValue("SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Path.GetDirectoryName(msCfg) & "/")
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "click:Button1")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.False(File.Exists(ordUser))
            ' The file is compared line by line, and it must still hold just its old line.
            Assert.Equal({"_USTN_CUSTOM_CONFIGURATION=D:/Old/"}, Lines(msCfg))
        End SyncLock
    End Sub

    <Fact>
    Public Sub SupportedVersions_OpensThePageThroughTheShell()
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            ' The recorder is set up in this folder, and PWD names it as the run's current folder.
            Dim cwd = ProgramDriver.TempDir("137.cwd")
            Dim log = Path.Combine(cwd, "opened.txt")
            ProgramDriver.RecordUrl(cwd, "https://www.peltelin.gov/cadd/main/version/currentversions.shtm", log)
            e("PWD") = cwd
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "click:Button2", "wait:1000")
            Assert.True(r.ExitCode = 3, r.Output)
            ' EndsWith and Trim allow text before the address and a trailing newline in the log.
            Assert.EndsWith("https://www.peltelin.gov/cadd/main/version/currentversions.shtm", File.ReadAllText(log).Trim())
        End SyncLock
    End Sub

    ' Open Org, Open WorkSets and F1 hand their folder or help page to Explorer.
    <Fact>
    Public Sub OpenOrgOpenWorkSetsAndHelp_StartExplorer()
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            Dim bin = ProgramDriver.TempDir("137.bin")
            Dim log = Path.Combine(bin, "explorer.log")
            ' Both spellings get a recorder, since the expected log shows the folder buttons start
            ' "Explorer.exe" and help starts "explorer.exe", and on a case-sensitive file system
            ' each name must exist separately.
            ProgramDriver.RecordProgram(bin, "Explorer.exe", log)
            ProgramDriver.RecordProgram(bin, "explorer.exe", log)
            ' The recorder folder goes first on PATH, so its programs are found before any others.
            e("PATH") = bin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")
            e("PELTELIN_ORGANIZATION_2024") = "/cad/org/"
            e("PELTELIN_WORKSETS_2024") = "/cad/worksets"
            ' The waits let each started program write its log line before the next click, which
            ' keeps the log in the asserted order.
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "click:CmdOpenOrg", "wait:700", "click:CmdOpenWS", "wait:700", "help:", "wait:700")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Equal({"Explorer.exe /cad/org/", "Explorer.exe /cad/worksets", "explorer.exe file:////cad/org/PELTELIN/Apps/WorkspaceDoctor/WorkspaceDoctor.htm"}, Lines(log))
        End SyncLock
    End Sub

    <Fact>
    Public Sub SelectAllNoneAndInvert_SetTheSteps()
        SyncLock GetType(ProgramDriver)
            ' Trace: Select All leaves CheckBox6 ticked, Select None clears CheckBox1, and then,
            ' with only CheckBox2 ticked, cmdClear inverts every box, so CheckBox2 goes off and
            ' CheckBox1, CheckBox4 and CheckBox6 come on.
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), Env(), 60000,
                                      "click:cmdSelectAll", "print:CheckBox6", "click:cmdSelectNone", "print:CheckBox1",
                                      "check:CheckBox2", "click:cmdClear", "print:CheckBox1", "print:CheckBox2", "print:CheckBox4", "print:CheckBox6")
            Assert.True(r.ExitCode = 3, r.Output)
            ' Only the CheckBox lines are kept, in printed order, trimmed of any carriage return.
            Dim values = r.Output.Split(ChrW(10)).Where(Function(l) l.StartsWith("CheckBox")).Select(Function(l) l.Trim()).ToArray()
            Assert.Equal({"CheckBox6=True", "CheckBox1=False", "CheckBox1=True", "CheckBox2=False", "CheckBox4=True", "CheckBox6=True"}, values)
        End SyncLock
    End Sub

    ' Close ends the program; for the two named users it first says goodbye.
    <Fact>
    Public Sub Close_SaysGoodbyeToANamedUserAndEnds()
        SyncLock GetType(ProgramDriver)
            Dim e = Env()
            e("USER") = "ab123cd"
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "click:cmdExit")
            ' Unlike the other tests' exit code 3, here the program ends itself with 0, and the
            ' driver's DRIVER DONE line never appears.
            Assert.True(r.ExitCode = 0, r.Output)
            Assert.Contains("Speak (Female voice): Goodbye Sam", r.Output)
            Assert.DoesNotContain("DRIVER DONE", r.Output)
            ' Any other user name gets no spoken goodbye.
            e("USER") = "someone"
            r = ProgramDriver.Run(ProgramDriver.PartExe(Exe), e, 60000, "click:cmdExit")
            Assert.True(r.ExitCode = 0, r.Output)
            Assert.DoesNotContain("Speak", r.Output)
        End SyncLock
    End Sub
End Class
