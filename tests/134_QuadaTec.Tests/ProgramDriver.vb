Imports System.CodeDom.Compiler
Imports System.IO

' Runs a WinForms program of this tree in its own process, from its own entry point, and drives
' its main form once it is open: the program's own start, and room for handlers that call End.
' Actions: "click:Name" (a button, menu or tool-strip item of the form), "check:Name" (a check
' box or option; "check:Name=index" flips the box of a list view's item), "select:Name=index" (an
' item of a list, or a tab), "help:" (F1), "call:Method" (a
' handler Control_Event of the form, called with that control and EventArgs.Empty, or
' "call:Method=value" with its event arguments made from value), "print:Name" (the Text of a
' control or item, a list's rows), "wait:ms". A dialog that a handler opens is written out
' ("DIALOG caption | texts") and closed, or, given "dialog:Caption=action;action" (with "ok:" for
' its OK button), those actions run on it. The program path may end in "|Form.Type" to open that
' form instead of the program's start. After the actions the driver prints "DRIVER DONE" and
' exits with code 3, so a program that ended itself shows as exit code 0 without that line.
Public Module ProgramDriver

    Private Const Source As String = "
using System; using System.Reflection; using System.Windows.Forms; using System.Linq;
static class Driver {
  // Leaves at once, so that no form is laid out or finalized while the runtime shuts down.
  [System.Runtime.InteropServices.DllImport(""libc"")] static extern void _exit(int code);
  static object Member(object o, string name) {
    var t = o.GetType(); var f = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.FlattenHierarchy;
    for (var b = t; b != null; b = b.BaseType) {
      var p = b.GetProperty(name, f); if (p != null && p.GetIndexParameters().Length == 0) return p.GetValue(o, null);
      var fi = b.GetField(name, f); if (fi != null) return fi.GetValue(o);
    }
    return null;
  }
  static void Act(Form form, string a) {
    int i = a.IndexOf(':'); string verb = a.Substring(0, i), name = a.Substring(i + 1);
    if (verb == ""wait"") { var end = DateTime.Now.AddMilliseconds(int.Parse(name)); while (DateTime.Now < end) { Application.DoEvents(); System.Threading.Thread.Sleep(20); } return; }
    if (verb == ""ok"") {
      var ok = AllControls(form).OfType<Button>().FirstOrDefault(b => b.DialogResult == DialogResult.OK || b.Text.Replace(""&"", """") == ""OK"");
      if (ok != null) typeof(Button).GetMethod(""OnClick"", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(ok, new object[] { EventArgs.Empty });
      else form.DialogResult = DialogResult.OK;
      return;
    }
    if (verb == ""help"") { typeof(Control).GetMethod(""OnHelpRequested"", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { new HelpEventArgs(System.Drawing.Point.Empty) }); return; }
    string arg = null;
    if (name.Contains(""="")) { arg = name.Substring(name.IndexOf('=') + 1); name = name.Substring(0, name.IndexOf('=')); }
    if (verb == ""call"") {
      var m = form.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
      var ps = m.GetParameters();
      object ea = EventArgs.Empty;
      if (arg != null) { var ctor = ps[1].ParameterType.GetConstructors().First(x => x.GetParameters().Length == 1); ea = ctor.Invoke(new[] { Convert.ChangeType(arg, ctor.GetParameters()[0].ParameterType) }); }
      object sender = name.Contains(""_"") ? Member(form, name.Substring(0, name.LastIndexOf('_'))) : null;
      m.Invoke(form, ps.Length == 0 ? null : new object[] { sender, ea }); return;
    }
    object c = Member(form, name);
    if (c == null) throw new Exception(""no member "" + name);
    if (verb == ""check"" && c is ListView) { var item = ((ListView)c).Items[int.Parse(arg)]; item.Checked = !item.Checked; return; }
    if (verb == ""check"") { c.GetType().GetProperty(""Checked"").SetValue(c, true, null); return; }
    if (verb == ""select"") {
      if (c is ListView) { foreach (ListViewItem it in ((ListView)c).SelectedItems) it.Selected = false; ((ListView)c).Items[int.Parse(arg)].Selected = true; }
      else if (c is ComboBox) ((ComboBox)c).SelectedIndex = int.Parse(arg);
      else if (c is TabControl) ((TabControl)c).SelectedIndex = int.Parse(arg);
      else ((ListBox)c).SelectedIndex = int.Parse(arg);
      return;
    }
    if (verb == ""click"") {
      if (c is ToolStripItem) ((ToolStripItem)c).PerformClick();
      else if (c is Button) ((Button)c).PerformClick();
      else c.GetType().GetMethod(""OnClick"", BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(EventArgs) }, null).Invoke(c, new object[] { EventArgs.Empty });
    } else if (verb == ""print"") {
      if (c is ListView) foreach (ListViewItem it in ((ListView)c).Items) Console.WriteLine(name + ""[]="" + string.Join("" | "", it.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(x => x.Text)) + (it.Selected ? "" (selected)"" : """") + (it.Checked ? "" (checked)"" : """"));
      else if (c is ListBox) foreach (object it in ((ListBox)c).Items) Console.WriteLine(name + ""[]="" + it);
      else if (c is CheckBox) Console.WriteLine(name + ""="" + ((CheckBox)c).Checked);
      else Console.WriteLine(name + ""="" + (c is Control ? ((Control)c).Text : c is ToolStripItem ? ((ToolStripItem)c).Text : c.ToString()));
    }
  }
  static Form main;
  static System.Collections.Generic.Dictionary<string, string[]> dialogScripts = new System.Collections.Generic.Dictionary<string, string[]>();
  static System.Collections.Generic.IEnumerable<Control> AllControls(Control c) {
    foreach (Control x in c.Controls) { yield return x; foreach (var y in AllControls(x)) yield return y; }
  }
  // Closes each dialog a handler opens (a modal form other than the main form), after writing
  // its caption and texts, so that no dialog waits for a click.
  static void CloseDialogs() {
    foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) {
      if (f == main || !f.Modal || f.Tag as string == ""seen"") continue;
      f.Tag = ""seen"";
      var texts = f.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public)
        .Where(x => x.FieldType == typeof(string)).Select(x => x.GetValue(f) as string)
        .Concat(AllControls(f).Where(x => !(x is Button)).Select(x => x.Text)).Where(x => !string.IsNullOrEmpty(x));
      Console.WriteLine(""DIALOG "" + f.Text + "" | "" + string.Join("" | "", texts).Replace(""\r"", "" "").Replace(""\n"", "" "")); Console.Out.Flush();
      string[] script;
      if (dialogScripts.TryGetValue(f.Text, out script)) {
        dialogScripts.Remove(f.Text);
        try { foreach (var a in script) Act(f, a); }
        catch (Exception e) { Console.WriteLine(""DRIVER ERROR "" + (e.InnerException ?? e)); Console.Out.Flush(); _exit(4); }
        if (f.Visible && f.DialogResult == DialogResult.None) { f.DialogResult = DialogResult.Cancel; f.Close(); }
        continue;
      }
      f.DialogResult = DialogResult.Cancel; f.Close();
    }
  }
  // The program runs as the entry assembly of an application domain of its own (so that what it
  // reads of itself, its name and folder, is its own), with the driver hooked in first.
  [STAThread] static int Main(string[] args) {
    string[] exeAndForm = args[0].Split('|');
    var setup = new AppDomainSetup { ApplicationBase = System.IO.Path.GetDirectoryName(exeAndForm[0]), ConfigurationFile = exeAndForm[0] + "".config"" };
    var domain = AppDomain.CreateDomain(System.IO.Path.GetFileNameWithoutExtension(exeAndForm[0]), null, setup);
    domain.SetData(""driver.args"", args);
    domain.DoCallBack(Hook);
    if (exeAndForm.Length > 1) domain.DoCallBack(RunForm);
    else domain.ExecuteAssembly(exeAndForm[0], new string[0]);
    return 5;
  }
  static void RunForm() {
    var exeAndForm = ((string[])AppDomain.CurrentDomain.GetData(""driver.args""))[0].Split('|');
    Application.Run((Form)Activator.CreateInstance(Assembly.LoadFrom(exeAndForm[0]).GetType(exeAndForm[1])));
  }
  static void Hook() {
    var args = (string[])AppDomain.CurrentDomain.GetData(""driver.args"");
    foreach (var a in args.Where(x => x.StartsWith(""dialog:""))) {
      var d = a.Substring(7); dialogScripts[d.Substring(0, d.IndexOf('='))] = d.Substring(d.IndexOf('=') + 1).Split(';');
    }
    args = args.Where(x => !x.StartsWith(""dialog:"")).ToArray();
    bool busy = false;
    var closer = new Timer { Interval = 300 };
    closer.Tick += delegate { CloseDialogs(); };
    closer.Start();
    Application.Idle += delegate {
      if (busy || Application.OpenForms.Count == 0) return;
      busy = true;
      try { main = Application.OpenForms[0]; foreach (var a in args.Skip(1)) { Act(main, a); Console.Out.Flush(); } }
      catch (Exception e) { Console.WriteLine(""DRIVER ERROR "" + (e.InnerException ?? e)); Console.Out.Flush(); _exit(4); }
      Console.WriteLine(""DRIVER DONE""); Console.Out.Flush(); _exit(3);
    };
  }
}"

    ''' <summary>
    ''' Compiles the driver (mcs through CodeDom) beside the program, with the program's own config
    ''' (its binding redirects) as the driver's, and returns its path.
    ''' </summary>
    Private Function DriverExe(exe As String) As String
        Dim driver = Path.Combine(Path.GetDirectoryName(exe), Path.GetFileNameWithoutExtension(exe) & ".driver" & Source.GetHashCode().ToString("x") & ".exe")
        If File.Exists(exe & ".config") Then File.Copy(exe & ".config", driver & ".config", True)
        If File.Exists(driver) Then Return driver
        Dim params As New CompilerParameters(New String() {"System.dll", "System.Core.dll", "System.Windows.Forms.dll", "System.Drawing.dll"}, driver)
        params.GenerateExecutable = True
        Dim results = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(params, Source)
        If results.Errors.HasErrors Then Throw New Exception(String.Join(vbLf, results.Errors.Cast(Of CompilerError)().Select(Function(e) e.ToString())))
        Return driver
    End Function

    Public Class Outcome
        Public ExitCode As Integer
        Public Output As String
        Public Function Line(prefix As String) As String
            For Each l In Output.Split(ChrW(10))
                If l.StartsWith(prefix & "=") Then Return l.Substring(prefix.Length + 1).TrimEnd(ChrW(13))
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Runs the program at exe with the environment given (name, value pairs; PWD is also its
    ''' working folder) and the actions.
    ''' </summary>
    Public Function Run(exe As String, env As IDictionary(Of String, String), timeoutMs As Integer, ParamArray actions As String()) As Outcome
        Dim psi As New ProcessStartInfo("mono", """" & DriverExe(exe) & """ """ & exe & """ " & String.Join(" ", actions.Select(Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.WorkingDirectory = If(env IsNot Nothing AndAlso env.ContainsKey("PWD"), env("PWD"), Path.GetDirectoryName(exe))
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        If env IsNot Nothing Then
            For Each kv In env
                psi.EnvironmentVariables(kv.Key) = kv.Value
            Next
        End If
        Using p = Process.Start(psi)
            Dim outTask = p.StandardOutput.ReadToEndAsync()
            Dim errTask = p.StandardError.ReadToEndAsync()
            If Not p.WaitForExit(timeoutMs) Then
                p.Kill()
                p.WaitForExit()
                Throw New TimeoutException("program did not finish: " & outTask.Result & errTask.Result)
            End If
            p.WaitForExit()
            Return New Outcome With {.ExitCode = p.ExitCode, .Output = outTask.Result & errTask.Result}
        End Using
    End Function

    ''' <summary>Path of the part's program, built beside the tests (the project reference copies it).</summary>
    Public Function PartExe(exeName As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(ProgramDriver).Assembly.Location), exeName)
    End Function

    Private _registry As String

    ''' <summary>
    ''' The registry of these tests: Mono keeps HKEY_LOCAL_MACHINE in files under MONO_REGISTRY_PATH,
    ''' read once a process, so the test process and the programs it starts share one temp folder.
    ''' </summary>
    Public Function RegistryPath() As String
        If _registry Is Nothing Then
            _registry = TempDir("registry")
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", _registry)
        End If
        Return _registry
    End Function

    ''' <summary>
    ''' Sets a value under HKEY_LOCAL_MACHINE in the tests' registry and writes it out at once (Mono
    ''' writes its registry files lazily), so a program started next reads it.
    ''' </summary>
    Public Sub SetMachineValue(subKey As String, name As String, value As Object)
        RegistryPath()
        Using k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(subKey)
            k.SetValue(name, value)
            k.Flush()
        End Using
    End Sub

    ''' <summary>
    ''' Makes the shell's way of opening url record it: Mono starts a URL as a file path under the
    ''' working folder, so an executable script there, at the URL's path, stands for the browser and
    ''' writes what it was started as into log.
    ''' </summary>
    Public Sub RecordUrl(cwd As String, url As String, log As String)
        Dim target = Path.Combine(cwd, url.Replace("://", ":/").Replace("/"c, Path.DirectorySeparatorChar))
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        File.WriteAllText(target, "#!/bin/sh" & vbLf & "echo ""$0 $@"" >> '" & log & "'" & vbLf)
        Process.Start("chmod", "+x """ & target & """").WaitForExit()
    End Sub

    ''' <summary>
    ''' Puts a recording program called name into dir (a folder to put first on PATH): it writes its
    ''' name and arguments as one line into log.
    ''' </summary>
    Public Sub RecordProgram(dir As String, name As String, log As String)
        Dim target = Path.Combine(dir, name)
        File.WriteAllText(target, "#!/bin/sh" & vbLf & "echo """ & name & " $@"" >> '" & log & "'" & vbLf)
        Process.Start("chmod", "+x """ & target & """").WaitForExit()
    End Sub

    ''' <summary>
    ''' A temp home for a program: HOME and the XDG folders Mono takes the user's application data
    ''' folders from (LocalApplicationData is home/.local/share, ApplicationData home/.config).
    ''' </summary>
    Public Function TempHome(env As IDictionary(Of String, String)) As String
        Dim home = TempDir("home")
        env("HOME") = home
        env("XDG_DATA_HOME") = Path.Combine(home, ".local", "share")
        env("XDG_CONFIG_HOME") = Path.Combine(home, ".config")
        Directory.CreateDirectory(env("XDG_DATA_HOME"))
        Directory.CreateDirectory(env("XDG_CONFIG_HOME"))
        Return home
    End Function

    ''' <summary>
    ''' Copies the program's folder (the tests' bin folder) into a fresh temp folder; returns the
    ''' program's path there.
    ''' </summary>
    Public Function CopyProgram(exeName As String) As String
        Dim source = Path.GetDirectoryName(PartExe(exeName))
        Dim dir = TempDir(Path.GetFileNameWithoutExtension(exeName))
        For Each f In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            Dim target = Path.Combine(dir, f.Substring(source.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            If Not f.Contains(".driver") Then File.Copy(f, target)
        Next
        Return Path.Combine(dir, exeName)
    End Function

    ''' <summary>A fresh temp folder.</summary>
    Public Function TempDir(name As String) As String
        Dim d = Path.Combine(Path.GetTempPath(), name & "." & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module
