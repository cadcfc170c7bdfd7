Imports System.IO
Imports Xunit

' One host state per process: the plug-in keeps its settings in shared fields.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The plug-in as it is installed: &lt;root&gt;\apps\qcinspector\c3dqcinspectorcore.dll with the
''' standards data in &lt;root&gt;\standardsData. The code cuts and joins these paths with
''' backslashes, which stay in file names here, so the plug-in file and the data files are made
''' under those names; the libraries it uses lie in root/apps/qcinspector, the base folder of an
''' application domain of its own in which acad's session runs.
''' </summary>
Public Class Installed
    Implements IDisposable

    Public ReadOnly Root As String
    Public ReadOnly Domain As AppDomain
    Public ReadOnly Host As Runner

    Public Sub New()
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Root = Path.Combine(Path.GetTempPath(), "t112_" & Guid.NewGuid.ToString("N"))
        Dim apps As String = Path.Combine(Root, "apps", "qcinspector")
        Directory.CreateDirectory(apps)
        For Each f As String In Directory.GetFiles(bin)
            Dim name As String = Path.GetFileName(f)
            If name.Equals("C3DQCInspectorCore.dll", StringComparison.OrdinalIgnoreCase) Then
                File.Copy(f, Root & "/apps\qcinspector\C3DQCInspectorCore.dll")
            ElseIf name.EndsWith(".dll") OrElse name.EndsWith(".exe") OrElse name.EndsWith(".pdb") Then
                File.Copy(f, Path.Combine(apps, name))
            End If
        Next
        File.WriteAllText(Root & "/apps\qcinspector\C3DQCInspectorCore.ini", "[EnvironmentSettings]" & vbLf & "CloseDialogTime=1" & vbLf)
        For Each xml As String In Directory.GetFiles(Path.Combine(bin, "standardsdata"))
            ' Read by the plug-in (root + "standardsData\...", a file name here) and by the standards library
            ' (root + "\standardsdata\...", read as a URI, so the backslashes turn into folder separators).
            File.Copy(xml, Root & "/standardsData\" & Path.GetFileName(xml), True)
            Directory.CreateDirectory(Path.Combine(Root, "standardsdata"))
            File.Copy(xml, Path.Combine(Root, "standardsdata", Path.GetFileName(xml)), True)
        Next
        Domain = AppDomain.CreateDomain("qc112", Nothing, New AppDomainSetup With {.ApplicationBase = apps})
        Host = CType(Domain.CreateInstanceAndUnwrap(GetType(Runner).Assembly.FullName, GetType(Runner).FullName), Runner)
        Host.Start(Root & "/apps\qcinspector\C3DQCInspectorCore.dll")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Host.Quit()
            AppDomain.Unload(Domain)
        Catch
        End Try
        For Each f As String In Directory.GetFiles(Path.GetTempPath())
            If Path.GetFileName(f).StartsWith(Path.GetFileName(Root) & "\") Then File.Delete(f)
        Next
        Try
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub
End Class
