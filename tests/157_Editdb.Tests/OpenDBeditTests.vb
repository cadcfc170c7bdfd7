Imports System.IO
Imports System.Reflection
Imports Acad
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Parallel runs are turned off for the assembly because these tests share the loaded plug-in's
''' static fields and the editor processes started from them.
''' </summary>
Public Class OpenDBeditTests
    ''' <summary>
    ''' The plug-in is loaded from a Tools folder under the test output; the first test relies on
    ''' that folder name being swapped for EntityManager.
    ''' </summary>
    Private Shared ReadOnly Plugin As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tools", "Editdb.dll")

    ''' <summary>
    ''' Joins the lines with line feeds into one script for a fresh session and throws away its
    ''' output; the session is returned so callers can read LastError.
    ''' </summary>
    Private Shared Function Run(ParamArray lines As String()) As AcadSession
        Dim session As New AcadSession(New StringReader(String.Join(vbLf, lines)), New StringWriter())
        session.Run()
        Return session
    End Function

    Private Shared Function PluginType() As Type
        ' Finds the Editdb assembly among those already loaded, so NETLOAD must have run first or
        ' First throws.
        Return AppDomain.CurrentDomain.GetAssemblies().First(Function(a) a.GetName().Name = "Editdb").GetType("Edit_db.OpenDBedit")
    End Function

    <Fact>
    Public Sub OpenDBedit_LooksForTheEditorInTheSiblingEntityManagerFolder()
        ' The plug-in's folder "Tools" becomes "EntityManager". Here the assembly's code base folder reads
        ' "file:/..." rather than "file:\...", so the prefix stays, the start fails and the command says where
        ' it looked.
        Using driver As New ModalDriver()
            Dim session = Run("NETLOAD " & Plugin, "NEW", "OpenDBedit")
            Assert.Null(session.LastError)
            Assert.Single(driver.Messages)
            Assert.StartsWith("Unable to launch ZennoRio from location: ", driver.Messages(0))
            Assert.Contains("/EntityManager\PayItemEMXEditor.exe", driver.Messages(0))
        End Using
    End Sub

    <Fact>
    Public Sub AcadQuiting_EndsEveryEditorTheCommandStartedAndNothingElse()
        Run("NETLOAD " & Plugin)
        ' Three 30-second sleep processes are started directly, not through the shell, so each
        ' Process handle can be waited on and killed.
        Dim first = Process.Start(New ProcessStartInfo("sleep", "30") With {.UseShellExecute = False})
        Dim editor = Process.Start(New ProcessStartInfo("sleep", "30") With {.UseShellExecute = False})
        Dim other = Process.Start(New ProcessStartInfo("sleep", "30") With {.UseShellExecute = False})
        Try
            ' as two runs of the command leave them: the editors kept, the last one's id stored
            Dim started = DirectCast(PluginType().GetField("launchedProcesses", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Process))
            ' Only first and editor are registered with the plug-in; other is left out so the test
            ' can show that AcadQuiting ends nothing it did not start.
            started.AddRange({first, editor})
            PluginType().GetField("processID").SetValue(Nothing, editor.Id)
            PluginType().GetMethod("AcadQuiting").Invoke(Nothing, Nothing)
            Assert.True(first.WaitForExit(5000))
            Assert.True(editor.WaitForExit(5000))
            Assert.False(other.HasExited)
        Finally
            ' Ends any survivors, so a failed assertion does not leave sleep processes running.
            For Each p In {first, editor, other}
                If Not p.HasExited Then p.Kill()
            Next
        End Try
    End Sub
End Class
