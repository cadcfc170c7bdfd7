Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Reflection

' Runs FileChecker.exe in its own process from its own start (My.MyApplication, frmMain_Load and
' MainStartup), with the project folder as its command line, and once the main form is idle calls
' one of the Script methods below on it. The output is the script's lines; a dialog that the
' program opens is written out as "DIALOG caption | text" and closed. The run ends with
' "SCRIPT DONE" (exit code 3). A dialog can be answered (see FC_ANSWER in the driver).
Public Module ProgramRun

    Private Const DriverSource As String = "
using System; using System.Linq; using System.Reflection; using System.Windows.Forms;
static class Driver {
  static Form main;
  static System.Collections.Generic.IEnumerable<Control> All(Control c) {
    foreach (Control x in c.Controls) { yield return x; foreach (Control y in All(x)) yield return y; }
  }
  // Answers a dialog: FC_ANSWER holds ""Name=text"" (a box to fill) and ""Name"" (a radio button
  // or check box to tick, or a button to press) items, separated by "";"", applied where the
  // dialog has that control; a dialog it doesn't fit is closed (Cancel).
  static void CloseDialogs() {
    foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) {
      if (f == main || !f.Modal || (f.Tag as string) == ""closed"") continue;
      f.Tag = ""closed"";
      var texts = All(f).Select(c => c.Text).Concat(f.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public)
        .Where(x => x.FieldType == typeof(string)).Select(x => x.GetValue(f) as string)).Where(t => !string.IsNullOrEmpty(t));
      Console.WriteLine(""DIALOG "" + f.Text + "" | "" + string.Join("" | "", texts).Replace(""\r"", "" "").Replace(""\n"", "" "")); Console.Out.Flush();
      bool answered = false;
      foreach (var a in (Environment.GetEnvironmentVariable(""FC_ANSWER"") ?? """").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)) {
        int eq = a.IndexOf('='); string name = eq < 0 ? a : a.Substring(0, eq);
        var c = All(f).FirstOrDefault(x => x.Name == name || (x is Button && x.Text.Replace(""&"", """") == name));
        if (c == null) continue;
        answered = true;
        if (eq >= 0) c.Text = a.Substring(eq + 1);
        else if (c is RadioButton) ((RadioButton)c).Checked = true;
        else if (c is CheckBox) ((CheckBox)c).Checked = true;
        else if (c is Button) { ((Button)c).PerformClick(); }
      }
      if (!f.IsDisposed && f.Visible) { f.DialogResult = answered ? DialogResult.OK : DialogResult.Cancel; f.Close(); }
    }
  }
  [STAThread] static int Main(string[] args) {
    var exe = Assembly.LoadFrom(Environment.GetEnvironmentVariable(""FC_EXE""));
    var script = Assembly.LoadFrom(Environment.GetEnvironmentVariable(""FC_SCRIPTS"")).GetType(""FileChecker.Tests.Scripts"").GetMethod(Environment.GetEnvironmentVariable(""FC_SCRIPT""));
    var closer = new Timer { Interval = 200 }; closer.Tick += delegate { CloseDialogs(); }; closer.Start();
    bool busy = false;
    Application.Idle += delegate {
      if (busy) return;
      main = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == ""frmMain"" && f.Visible);
      if (main == null) return;
      busy = true;
      try { script.Invoke(null, new object[] { main }); }
      catch (Exception e) { Console.WriteLine(""SCRIPT ERROR "" + (e.InnerException ?? e)); Console.Out.Flush(); Environment.Exit(4); }
      Console.WriteLine(""SCRIPT DONE""); Console.Out.Flush(); Environment.Exit(3);
    };
    exe.EntryPoint.Invoke(null, exe.EntryPoint.GetParameters().Length == 0 ? null : new object[] { new string[0] });
    return 5;
  }
}"

    Private _driver As String

    Private Function Driver() As String
        If _driver IsNot Nothing Then Return _driver
        ' Beside the program, so that its assemblies resolve as they do for the program itself.
        Dim exe As String = Path.Combine(Path.GetDirectoryName(PartExe()), "FileChecker.driver" & DriverSource.GetHashCode().ToString("x") & ".exe")
        If File.Exists(exe) Then
            _driver = exe
            Return exe
        End If
        Using cs As CodeDomProvider = CodeDomProvider.CreateProvider("CSharp")
            ' The program's binding redirects (System.Resources.Extensions for its form resources).
            File.Copy(PartExe() & ".config", exe & ".config", True)
            Dim p As New CompilerParameters(New String() {"System.dll", "System.Core.dll", "System.Windows.Forms.dll", "System.Drawing.dll"}, exe)
            p.GenerateExecutable = True
            Dim r As CompilerResults = cs.CompileAssemblyFromSource(p, DriverSource)
            If r.Errors.HasErrors Then Throw New Exception(String.Join(vbLf, r.Errors.Cast(Of CompilerError)().Select(Function(x) x.ToString())))
        End Using
        _driver = exe
        Return exe
    End Function

    Public Function PartExe() As String
        Return Path.Combine(Path.GetDirectoryName(GetType(ProgramRun).Assembly.Location), "FileChecker.exe")
    End Function

    Public Class Result
        Public ExitCode As Integer
        Public Output As String
        Public ReadOnly Property Lines As String()
            Get
                Return Output.Split({vbLf}, StringSplitOptions.None).Select(Function(l) l.TrimEnd(ChrW(13))).ToArray()
            End Get
        End Property
        ' The values of the "name=" lines the script printed, in order.
        Public Function Values(name As String) As String()
            Return Lines.Where(Function(l) l.StartsWith(name & "=")).Select(Function(l) l.Substring(name.Length + 1)).ToArray()
        End Function
    End Class

    ''' <summary>
    ''' Runs the program on projectFolder (its command line) with the environment given, then the
    ''' named script. home is the run's HOME (its registry and settings), server the folder
    ''' FDOTSS4_SERVER names and projects the folder File > Open starts in.
    ''' </summary>
    Public Function Run(script As String, projectFolder As String, server As String, home As String, Optional answer As String = "",
                        Optional projects As String = Nothing, Optional timeoutMs As Integer = 120000) As Result
        Dim psi As New ProcessStartInfo("mono", """" & Driver() & """ " & projectFolder)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.WorkingDirectory = home
        psi.EnvironmentVariables("FC_EXE") = PartExe()
        psi.EnvironmentVariables("FC_SCRIPTS") = GetType(ProgramRun).Assembly.Location
        psi.EnvironmentVariables("FC_SCRIPT") = script
        psi.EnvironmentVariables("FC_ANSWER") = answer
        psi.EnvironmentVariables("HOME") = home
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(home, ".config")
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(home, "registry")
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("TMPDIR") = Path.Combine(home, "tmp")
        ' The projects folder (the variable the PELTELIN_PROJECTS setting names), where File > Open starts.
        If projects Is Nothing Then
            psi.EnvironmentVariables.Remove("PELTELIN2SS4_PROJECTS")
        Else
            psi.EnvironmentVariables("PELTELIN2SS4_PROJECTS") = projects
        End If
        If server Is Nothing Then
            psi.EnvironmentVariables.Remove("FDOTSS4_SERVER")
        Else
            psi.EnvironmentVariables("FDOTSS4_SERVER") = server
        End If
        Using p As Process = Process.Start(psi)
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(timeoutMs) Then
                p.Kill()
                Throw New TimeoutException("FileChecker did not finish: " & out.Result)
            End If
            p.WaitForExit()
            Return New Result With {.ExitCode = p.ExitCode, .Output = out.Result & err.Result}
        End Using
    End Function

End Module
