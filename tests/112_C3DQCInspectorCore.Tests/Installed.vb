Imports System.IO
Imports Xunit

' One host state per process: the plug-in keeps its settings in shared fields.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The plug-in as it is installed: &lt;root&gt;/apps/qcinspector/C3DQCInspectorCore.dll with its ini file
''' and the libraries it uses (the base folder of an application domain of its own in which acad's
''' session runs). MONO_IOMAP maps the backslashes the code joins paths with, but the plug-in finds
''' its standards files by cutting "apps\qcinspector\c3dqcinspectorcore.dll" off its lower-cased
''' location, which holds slashes here: nothing is cut, and it reads
''' &lt;location&gt;standardsData\*.xml, so the data lie in apps/qcinspector/c3dqcinspectorcore.dllstandardsData
''' too. The standards library cuts its own path at "apps" and reads &lt;root&gt;\standardsdata\*.xml.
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
            If name.EndsWith(".dll") OrElse name.EndsWith(".exe") OrElse name.EndsWith(".pdb") Then File.Copy(f, Path.Combine(apps, name))
        Next
        File.WriteAllText(Path.Combine(apps, "C3DQCInspectorCore.ini"), "[EnvironmentSettings]" & vbLf & "CloseDialogTime=1" & vbLf)
        For Each data As String In {Path.Combine(apps, "c3dqcinspectorcore.dllstandardsData"), Path.Combine(Root, "standardsdata")}
            Directory.CreateDirectory(data)
            For Each xml As String In Directory.GetFiles(Path.Combine(bin, "standardsdata"))
                File.Copy(xml, Path.Combine(data, Path.GetFileName(xml)))
            Next
        Next
        Domain = AppDomain.CreateDomain("qc112", Nothing, New AppDomainSetup With {.ApplicationBase = apps})
        Host = CType(Domain.CreateInstanceAndUnwrap(GetType(Runner).Assembly.FullName, GetType(Runner).FullName), Runner)
        Host.Start(Path.Combine(apps, "C3DQCInspectorCore.dll"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Host.Quit()
            AppDomain.Unload(Domain)
        Catch
        End Try
        Try
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub
End Class
