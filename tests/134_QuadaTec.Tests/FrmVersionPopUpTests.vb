Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' The program runs in its own process (ProgramDriver) under a registry of the tests' own
' (ProgramDriver.RegistryPath), where these tests make the product keys.
Public Class FrmVersionPopUpTests

    ''' <summary>
    ''' Env calls RegistryPath while building the dictionary, so this process points at the tests'
    ''' registry folder before Registry.LocalMachine is touched. It then deletes both product key
    ''' trees so each test starts with nothing installed. The False argument means a tree that is
    ''' not there raises no error.
    ''' </summary>
    Private Shared Function Env() As Dictionary(Of String, String)
        Dim e As New Dictionary(Of String, String) From {{"MONO_REGISTRY_PATH", ProgramDriver.RegistryPath()}}
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Bentley", False)
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\PELTELIN", False)
        Return e
    End Function

    <Fact>
    Public Sub Load_ShowsInstalledVersionsAndNotInstalled()
        ' Locking on the test type makes these tests run one at a time. They share one registry
        ' folder and delete and rewrite the same keys, so a parallel test could wipe keys between
        ' set-up and run.
        SyncLock GetType(FrmVersionPopUpTests)
            Dim e = Env()
            ' Only three products get a version value. The other four labels are therefore
            ' expected to show their not-installed text.
            ProgramDriver.SetMachineValue("SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "Version", "10.12.00.4")
            ProgramDriver.SetMachineValue("SOFTWARE\Bentley\CONNECTIONClient\{FA95DCB2-7F5F-4B5C-AD0B-5E8B7E87A557}", "Version", "11.0.3")
            ProgramDriver.SetMachineValue("SOFTWARE\PELTELIN\PELTELIN_CONNECT_2024\", "RELEASE_VERSION", "2024.2")
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe("QuadaTec.exe"), e, 60000,
                                      "print:Label15", "print:Label3", "print:Label14", "print:Label16", "print:Label1", "print:Label2", "print:Label18")
            ' Exit code 3 means the driver ran every print action with the form still open. The
            ' assertion message is the whole output, so a failure shows what the program printed.
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Equal("ORD Version      =    10.12.00.4", r.Line("Label15"))
            Assert.Equal("MELTARA Not Installed", r.Line("Label3"))
            Assert.Equal("OBD Not Installed", r.Line("Label14"))
            Assert.Equal("MicroStation Not Installed", r.Line("Label16"))
            Assert.Equal("ProStructures Not Installed", r.Line("Label1"))
            Assert.Equal("ConnectionClient   =   11.0.3", r.Line("Label2"))
            Assert.Equal("PELTELIN Version   =    2024.2", r.Line("Label18"))
        End SyncLock
    End Sub

    <Fact>
    Public Sub Close_EndsTheProgram()
        SyncLock GetType(FrmVersionPopUpTests)
            ' Button6's handler is expected to end the program. The driver then never prints its
            ' DRIVER DONE line, and the process exits with 0 instead of 3.
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe("QuadaTec.exe"), Env(), 60000, "click:Button6")
            Assert.True(r.ExitCode = 0, r.Output)
            Assert.DoesNotContain("DRIVER DONE", r.Output)
        End SyncLock
    End Sub

    <Fact>
    Public Sub CurrentSupportedVersions_OpensThePageThroughTheShell()
        SyncLock GetType(FrmVersionPopUpTests)
            Dim e = Env()
            ' The program starts a URL as a file path under its working folder. RecordUrl
            ' therefore puts a recording script at that path inside a fresh folder, and PWD makes
            ' that folder the working directory.
            Dim cwd = ProgramDriver.TempDir("134.cwd")
            Dim log = Path.Combine(cwd, "opened.txt")
            Dim url = "https://www.roads.example/cadd/main/version/currentversions.shtm"
            ProgramDriver.RecordUrl(cwd, url, log)
            e("PWD") = cwd
            ' The one-second wait gives the started script time to append to the log before the
            ' driver exits.
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe("QuadaTec.exe"), e, 60000, "click:Button1", "wait:1000")
            Assert.True(r.ExitCode = 3, r.Output)
            ' The log line holds how the script was started plus its arguments. Trim drops the
            ' trailing space and newline, and EndsWith ignores whatever path comes before the URL.
            Assert.EndsWith("https://www.roads.example/cadd/main/version/currentversions.shtm", File.ReadAllText(log).Trim())
        End SyncLock
    End Sub
End Class
