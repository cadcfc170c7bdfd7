Imports System.Diagnostics
Imports System.IO
Imports System.Linq

''' <summary>
''' Runs a host stand-in program (stubs/acad or stubs/ustation) from its own build folder, as a README start row does
''' from the repository root, with MONO_IOMAP=all: its arguments, then its input. Returns what it printed when it ends,
''' or when it has printed until (it is then stopped), or after a minute.
''' </summary>
Public Module HostProgram
    Public Function Run(program As String, input As String, until As String, ParamArray args As String()) As String
        Dim root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(root, "stubs", program, "bin", "Debug", "net48", program & ".exe") & """ " &
                                        String.Join(" ", args.Select(Function(a) """" & a.Replace("""", "\""") & """"))) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = root}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim output As New Text.StringBuilder()
        Dim add As DataReceivedEventHandler = Sub(s, e)
                                                  SyncLock output
                                                      output.AppendLine(e.Data)
                                                  End SyncLock
                                              End Sub
        Using p = Process.Start(psi)
            AddHandler p.OutputDataReceived, add
            AddHandler p.ErrorDataReceived, add
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            p.StandardInput.Write(input)
            p.StandardInput.Close()
            Dim deadline = Date.Now.AddMinutes(1)
            Do While Not p.WaitForExit(100) AndAlso Date.Now < deadline
                SyncLock output
                    If until IsNot Nothing AndAlso output.ToString().Contains(until) Then Exit Do
                End SyncLock
            Loop
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
        End Using
        Return output.ToString()
    End Function
End Module
