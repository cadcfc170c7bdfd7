Imports Microsoft.Win32
Imports Xunit

' FrmWorkspaceDr is the older variant of the main form; nothing in the program opens it, so the
' driver opens it by name.
Public Class FrmWorkspaceDrTests

    <Fact>
    Public Sub Load_BlanksProductsThatAreNotInstalled()
        SyncLock GetType(ProgramDriver)
            ' The environment is built by hand here: the worksets variable is set so TextBox2
            ' shows it, and the organization variable is empty.
            Dim e As New Dictionary(Of String, String) From {{"MONO_REGISTRY_PATH", ProgramDriver.RegistryPath()}, {"PELTELIN_WORKSETS_2024", "/cad/ws/"}, {"PELTELIN_ORGANIZATION_2024", ""}}
            ProgramDriver.TempHome(e)
            ' Only the first product tree is cleared; the version value written next is the one
            ' installed product.
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Bentley", False)
            ProgramDriver.SetMachineValue("SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "Version", "10.17.2")
            ' The form name after "|" tells the driver which form to open in place of the
            ' program's startup form.
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe("WorkspaceDoctor.exe") & "|WorkspaceDoctor.FrmWorkspaceDr", e, 60000,
                                      "print:txtMS", "print:TxtORDVersion", "print:TextBox1", "print:TextBox2")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Equal("MS Version         =    10.17.2", r.Line("txtMS"))
            ' A product that is not installed leaves this box empty, unlike the "Not Installed"
            ' text of the main form.
            Assert.Equal("", r.Line("TxtORDVersion"))
            Assert.Equal("Variable is not set", r.Line("TextBox1"))
            Assert.Equal("/cad/ws/", r.Line("TextBox2"))
        End SyncLock
    End Sub

    ' Reset without the organization variable: the per-user folders go, the product cfg files stay.
    <Fact>
    Public Sub Reset_WithoutTheOrganizationLeavesTheCfgAlone()
        SyncLock GetType(ProgramDriver)
            Dim e As New Dictionary(Of String, String) From {{"MONO_REGISTRY_PATH", ProgramDriver.RegistryPath()}, {"PELTELIN_ORGANIZATION_2024", ""}}
            ProgramDriver.TempHome(e)
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Bentley", False)
            ' Only an empty version folder is made, so the check below is on the folder itself.
            Dim user = IO.Path.Combine(e("XDG_DATA_HOME"), "Bentley", "View", "24.0.0")
            IO.Directory.CreateDirectory(user)
            Dim cfg = IO.Path.Combine(ProgramDriver.TempDir("137.cfg"), "ConfigurationSetup.cfg")
            IO.File.WriteAllText(cfg, "_USTN_CUSTOM_CONFIGURATION=D:/Old/" & vbCrLf)
            ProgramDriver.SetMachineValue("SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "ConfigurationPath", IO.Path.GetDirectoryName(cfg) & "/")
            Dim r = ProgramDriver.Run(ProgramDriver.PartExe("WorkspaceDoctor.exe") & "|WorkspaceDoctor.FrmWorkspaceDr", e, 60000, "click:Button1")
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.False(IO.Directory.Exists(user))
            ' The raw text, including its CRLF, is compared, so even the line ending must be
            ' untouched.
            Assert.Equal("_USTN_CUSTOM_CONFIGURATION=D:/Old/" & vbCrLf, IO.File.ReadAllText(cfg))
        End SyncLock
    End Sub
End Class
