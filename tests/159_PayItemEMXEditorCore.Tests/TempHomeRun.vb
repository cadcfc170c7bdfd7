Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Runs the editor's jobs (EMXEditorJobs) in a child runner whose HOME is a temporary folder.
''' </summary>
Public Class TempHomeRun

    ''' <summary>
    ''' Runs only in the parent; the child process sees EMX159_CHILD=1 and returns at once, so it
    ''' does not start another child.
    ''' </summary>
    <Fact>
    Public Sub EditorJobs_PassInAChildProcessWithATemporaryHome()
        If Environment.GetEnvironmentVariable("EMX159_CHILD") = "1" Then Return
        Dim home As String = Path.Combine(Path.GetTempPath(), "emx159home_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(home)
        ' The console runner that is running these tests.
        Dim runner As String = Environment.GetCommandLineArgs()(0)
        ' -class limits the child to EMXEditorJobs, and -noshadow keeps the assembly in its build
        ' folder, where PartFolder starts looking.
        Dim psi As New ProcessStartInfo("mono", """" & runner & """ """ & GetType(TempHomeRun).Assembly.Location & """ -class Tests159.EMXEditorJobs -noshadow") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("HOME") = home
        psi.EnvironmentVariables("EMX159_CHILD") = "1"
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Try
            Using child As Process = Process.Start(psi)
                ' Both streams are read asynchronously before waiting, so a full pipe cannot stall
                ' the child.
                Dim errText = child.StandardError.ReadToEndAsync()
                Dim outText = child.StandardOutput.ReadToEndAsync()
                ' The child is killed after two minutes; the plain WaitForExit that follows makes
                ' sure it has ended before ExitCode is read.
                If Not child.WaitForExit(120000) Then child.Kill()
                child.WaitForExit()
                Dim report As String = outText.Result & errText.Result
                Assert.True(child.ExitCode = 0, report)
                Assert.Contains("Failed: 0", report)
                ' "Total: 0" would mean no job ran, for example if the class filter matched
                ' nothing.
                Assert.DoesNotContain("Total: 0", report)
            End Using
        Finally
            ' Removes the temporary home with the settings and sample copies written there.
            Directory.Delete(home, True)
        End Try
    End Sub

End Class
