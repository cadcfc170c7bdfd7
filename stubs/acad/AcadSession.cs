// Part of the Autodesk host stand-in's program (acad.exe): the command line. Each line is a command, a space
// is Enter (words after the command name answer its prompts), "(name args...)" calls a LISP function. Host
// commands: NETLOAD <dll>, NEW [file], OPEN <file>, SAVE, SAVEAS <file>, CLOSE, QUIT, LINE, LAYER, LIST, ERASE, and the
// corridor runner's ALIGNMENT, SURFACE, SUBASSEMBLY (CorridorRunner);
// every other name runs the loaded plug-ins' command of that name in the active drawing; "(command "name" ...)"
// runs a command with its answers. Text a command sends (Document.SendStringToExecute) runs after it. Tests drive the
// same dispatch in-process: new AcadSession(input, output), then Run() or Execute(line).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using AutodeskHost;

namespace Acad
{
    public class AcadSession
    {
        private readonly Dictionary<string, CommandEntry> commands = new Dictionary<string, CommandEntry>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<(Document, Type), object> instances = new Dictionary<(Document, Type), object>();
        private readonly List<IExtensionApplication> applications = new List<IExtensionApplication>();

        /// <summary>A session reading its lines from input and printing to output. Drawings left open by an earlier session are closed.</summary>
        public AcadSession(TextReader input, TextWriter output) : this(input.ReadLine, output) { }

        public AcadSession(Func<string> input, TextWriter output)
        {
            HostConsole.Input = input;
            HostConsole.Out = output;
            HostConsole.ClearPending();
            HostSession.ClearPosted();
            HostCommandLine.Run = ExecuteOne;
            foreach (var d in Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager) HostSession.Close(d);
        }

        public bool HasQuit { get; private set; }
        /// <summary>The exception that ended the last failed command (null after a command that ran through).</summary>
        public System.Exception LastError { get; private set; }
        public IEnumerable<string> CommandNames => commands.Keys;
        public Document ActiveDocument => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

        /// <summary>Runs lines until the end of input or QUIT.</summary>
        public void Run()
        {
            while (!HasQuit)
            {
                string line = HostConsole.ReadLine();
                if (line == null) break;
                Execute(line);
            }
        }

        /// <summary>Runs one command line, then the text the command sent to the command line
        /// (Document.SendStringToExecute); later prompts read further lines from the input.</summary>
        public void Execute(string line)
        {
            ExecuteOne(line);
            while (!HasQuit && HostSession.TryTakePosted(out var doc, out var text))
            {
                if (doc != null && Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Contains(doc))
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = doc;
                foreach (var posted in PostedLines(text)) ExecuteOne(posted);
            }
        }

        /// <summary>Sent text as command lines: Escape and Ctrl+C cancel (dropped), a LISP expression is one line,
        /// otherwise a line break ends a line.</summary>
        private static IEnumerable<string> PostedLines(string text)
        {
            text = (text ?? "").Replace("\u001b", "").Replace("\u0003", "");
            int i = 0;
            while (i < text.Length)
            {
                if (char.IsWhiteSpace(text[i])) { i++; continue; }
                int start = i;
                if (text[i] == '(')
                {
                    int depth = 0; bool quoted = false;
                    for (; i < text.Length; i++)
                    {
                        char c = text[i];
                        if (c == '"' && (i == 0 || text[i - 1] != '\\')) quoted = !quoted;
                        else if (!quoted && c == '(') depth++;
                        else if (!quoted && c == ')' && --depth == 0) { i++; break; }
                    }
                }
                else
                    while (i < text.Length && text[i] != '\n' && text[i] != '\r') i++;
                yield return text.Substring(start, i - start).Trim();
            }
        }

        private void ExecuteOne(string line)
        {
            line = (line ?? "").Trim();
            if (line.Length == 0 || line.StartsWith(";")) return;
            HostConsole.WriteLine("Command: " + line);
            LastError = null;
            try
            {
                if (line.StartsWith("(")) { Lisp(line); return; }
                int sp = line.IndexOf(' ');
                // AutoCAD gives each prefix a meaning (underscore for the English name, period for
                // the built-in command, hyphen for the command-line form); here all three are
                // stripped and the bare name runs the same way.
                string name = (sp < 0 ? line : line.Substring(0, sp)).TrimStart('_', '.', '-');
                string rest = sp < 0 ? "" : line.Substring(sp + 1).Trim();
                switch (name.ToUpperInvariant())
                {
                    case "NETLOAD": NetLoad(Arg(rest, "Assembly file name: ")); return;
                    case "NEW": HostSession.New(rest.Length == 0 ? null : rest); HostConsole.WriteLine("New drawing " + ActiveDocument.Name); return;
                    case "OPEN": HostSession.Open(Arg(rest, "Enter name of drawing to open: ")); HostConsole.WriteLine("Opened " + ActiveDocument.Name); return;
                    case "SAVE": HostSession.Save(Active(), rest.Length > 0 ? rest : Active().Name); HostConsole.WriteLine("Saved " + ActiveDocument.Name); return;
                    case "SAVEAS": HostSession.Save(Active(), Arg(rest, "Save drawing as: ")); HostConsole.WriteLine("Saved " + ActiveDocument.Name); return;
                    case "CLOSE": HostSession.Close(Active()); return;
                    case "QUIT": case "EXIT": Quit(); return;
                }
                RunCommand(name, rest.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries));
            }
            catch (System.Exception e)
            {
                if (e is TargetInvocationException t && t.InnerException != null) e = t.InnerException;
                LastError = e;
                HostConsole.WriteLine("; error: " + e.Message);
            }
        }

        /// <summary>Runs a host or plug-in command with answers for its first prompts.</summary>
        private void RunCommand(string name, IEnumerable<string> answers)
        {
            // (command "NETLOAD" "<dll>"), as a program driving the host sends it.
            if (name.Equals("NETLOAD", StringComparison.OrdinalIgnoreCase)) { NetLoad(Arg(answers.FirstOrDefault() ?? "", "Assembly file name: ")); return; }
            HostConsole.ClearPending();
            HostConsole.Push(answers);
            // The drawing's command events (CommandWillStart, then CommandEnded, or CommandCancelled when it fails).
            var doc = ActiveDocument;
            bool known = commands.TryGetValue(name, out var entry) && !entry.IsLisp
                         || new[] { "LINE", "LAYER", "LIST", "ERASE", "ALIGNMENT", "SURFACE", "SUBASSEMBLY" }.Contains(name.ToUpperInvariant());
            if (known) HostSession.CommandWillStart(doc, name);
            bool ended = false;
            try
            {
                switch (name.ToUpperInvariant())
                {
                    case "LINE": Line(); ended = true; return;
                    case "LAYER": Layer(); ended = true; return;
                    case "LIST": List(); ended = true; return;
                    case "ERASE": HostEditCommands.Erase(Active()); ended = true; return;
                    case "ALIGNMENT": CorridorRunner.Alignment(Active()); ended = true; return;
                    case "SURFACE": CorridorRunner.Surface(Active()); ended = true; return;
                    case "SUBASSEMBLY": CorridorRunner.Run(Active()); ended = true; return;
                }
                if (!known)
                {
                    HostConsole.WriteLine("Unknown command \"" + name.ToUpperInvariant() + "\".  Press F1 for help.");
                    return;
                }
                Invoke(entry, null);
                ended = true;
            }
            finally
            {
                HostConsole.ClearPending();
                if (known) { if (ended) HostSession.CommandEnded(doc, name); else HostSession.CommandCancelled(doc, name); }
            }
        }

        private static string Arg(string rest, string prompt)
        {
            if (rest.Length > 0) return rest.Trim('"');
            return (HostConsole.Prompt(prompt) ?? "").Trim().Trim('"');
        }

        private Document Active() => ActiveDocument ?? throw new InvalidOperationException("No drawing is open.");

        public void NetLoad(string path)
        {
            var asm = PluginLoader.Load(path);
            foreach (var c in PluginLoader.Commands(asm)) commands[c.Name] = c;
            foreach (var app in PluginLoader.ExtensionApplications(asm))
            {
                applications.Add(app);
                app.Initialize();
            }
            HostConsole.WriteLine("Loaded " + Path.GetFileName(path));
        }

        private object Invoke(CommandEntry entry, object[] args)
        {
            object target = null;
            if (!entry.Method.IsStatic)
            {
                var key = (ActiveDocument, entry.DeclaringType);
                if (!instances.TryGetValue(key, out target))
                {
                    target = Activator.CreateInstance(entry.DeclaringType, true);
                    instances[key] = target;
                }
            }
            return entry.Method.Invoke(target, args ?? (entry.Method.GetParameters().Length == 0 ? null : new object[entry.Method.GetParameters().Length]));
        }

        /// <summary>Ends the session: the quit events, then each plug-in's Terminate.</summary>
        public void Quit()
        {
            if (HasQuit) return;
            HasQuit = true;
            HostSession.Quit();
            foreach (var app in applications)
            {
                try { app.Terminate(); } catch (System.Exception e) { HostConsole.WriteLine("; error: " + e.Message); }
            }
        }

        // ---- LISP: (name "text" 12 1.5 T nil) ----
        private void Lisp(string line)
        {
            // Only a flat call is read: unlike AutoLISP, nested expressions are not evaluated, and
            // every leading and trailing parenthesis is dropped before the tokens are split.
            var tokens = LispTokens(line.Trim().TrimStart('(').TrimEnd(')'));
            if (tokens.Count == 0) return;
            if (new[] { "command", "command-s", "vl-cmdf" }.Contains(tokens[0].text.ToLowerInvariant()))
            {
                // (command "name" "answer" ...): runs the command with the answers; "" is Enter.
                if (tokens.Count > 1) RunCommand(tokens[1].text.TrimStart('_', '.', '-'), tokens.Skip(2).Select(t => t.text));
                HostConsole.WriteLine("nil");
                return;
            }
            // Only LISP functions registered by loaded plug-ins exist here; AutoLISP's built-in
            // functions such as setq end in this no-function error.
            if (!commands.TryGetValue(tokens[0].text, out var entry) || !entry.IsLisp)
            {
                HostConsole.WriteLine("; error: no function definition: " + tokens[0].text.ToUpperInvariant());
                return;
            }
            var rb = new ResultBuffer(tokens.Skip(1).Select(t => LispValue(t.text, t.quoted)).ToArray());
            object result = Invoke(entry, entry.Method.GetParameters().Length == 0 ? null : new object[] { rb });
            HostConsole.WriteLine(LispText(result));
        }

        private static List<(string text, bool quoted)> LispTokens(string s)
        {
            var list = new List<(string, bool)>();
            int i = 0;
            while (i < s.Length)
            {
                if (char.IsWhiteSpace(s[i])) { i++; continue; }
                if (s[i] == '"')
                {
                    var sb = new StringBuilder();
                    i++;
                    while (i < s.Length && s[i] != '"') { if (s[i] == '\\' && i + 1 < s.Length) i++; sb.Append(s[i]); i++; }
                    i++;
                    list.Add((sb.ToString(), true));
                }
                else
                {
                    int j = i;
                    while (j < s.Length && !char.IsWhiteSpace(s[j])) j++;
                    list.Add((s.Substring(i, j - i), false));
                    i = j;
                }
            }
            return list;
        }

        // LISP data type codes of typed values: Text 5005, Int16 5003, Int32 5010, Double 5001, T 5021, nil 5019.
        private static TypedValue LispValue(string text, bool quoted)
        {
            if (quoted) return new TypedValue(5005, text);
            if (text.Equals("nil", StringComparison.OrdinalIgnoreCase)) return new TypedValue(5019);
            if (text.Equals("T", StringComparison.OrdinalIgnoreCase)) return new TypedValue(5021);
            if (short.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out short s)) return new TypedValue(5003, s);
            if (int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out int n)) return new TypedValue(5010, n);
            if (double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out double d)) return new TypedValue(5001, d);
            return new TypedValue(5005, text);
        }

        private static string LispText(object result)
        {
            switch (result)
            {
                case null: return "nil";
                case bool b: return b ? "T" : "nil";
                case string s: return "\"" + s + "\"";
                case ResultBuffer rb: return "(" + string.Join(" ", rb.AsArray().Select(v => LispText(v.TypeCode == 5019 ? null : v.TypeCode == 5021 ? (object)true : v.Value))) + ")";
                case IFormattable f: return f.ToString(null, CultureInfo.InvariantCulture);
                default: return result.ToString();
            }
        }

        // ---- host drawing commands ----
        private void Line()
        {
            var doc = Active();
            var first = doc.Editor.GetPoint("Specify first point: ");
            if (first.Status != PromptStatus.OK) return;
            var from = first.Value;
            while (true)
            {
                // Unlike AutoCAD's LINE, there is no Close or Undo option, and any result other
                // than a point ends the command.
                var next = doc.Editor.GetPoint(new PromptPointOptions("Specify next point: ") { AllowNone = true, BasePoint = from, UseBasePoint = true });
                if (next.Status != PromptStatus.OK) return;
                using (var tr = doc.Database.TransactionManager.StartTransaction())
                {
                    var space = (BlockTableRecord)tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite);
                    var line = new Line(from, next.Value);
                    line.SetDatabaseDefaults(doc.Database);
                    space.AppendEntity(line);
                    tr.AddNewlyCreatedDBObject(line, true);
                    tr.Commit();
                    HostConsole.WriteLine("Line " + line.Handle);
                }
                from = next.Value;
            }
        }

        private void Layer()
        {
            var doc = Active();
            // AutoCAD's -LAYER offers many more options (On, Off, Color, Freeze and others) and
            // keeps asking for options until Enter; here only these five are offered, and the
            // command ends after one option and one layer name.
            var opt = new PromptKeywordOptions("Enter an option");
            opt.Keywords.Add("New"); opt.Keywords.Add("Make"); opt.Keywords.Add("Set"); opt.Keywords.Add("Lock"); opt.Keywords.Add("Unlock");
            var k = doc.Editor.GetKeywords(opt);
            if (k.Status != PromptStatus.OK) return;
            var name = doc.Editor.GetString(new PromptStringOptions("Enter name of layer: ") { AllowSpaces = true });
            if (name.Status != PromptStatus.OK || name.StringResult.Length == 0) return;
            if (k.StringResult == "Lock" || k.StringResult == "Unlock") { HostEditCommands.LockLayers(doc, name.StringResult, k.StringResult == "Lock"); return; }
            using (var tr = doc.Database.TransactionManager.StartTransaction())
            {
                var lt = (LayerTable)tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead);
                if (k.StringResult != "Set" && !lt.Has(name.StringResult))
                {
                    lt.UpgradeOpen();
                    var rec = new LayerTableRecord { Name = name.StringResult };
                    lt.Add(rec);
                    tr.AddNewlyCreatedDBObject(rec, true);
                }
                if (k.StringResult != "New") doc.Database.Clayer = lt[name.StringResult];
                tr.Commit();
            }
        }

        private void List()
        {
            // Unlike AutoCAD's LIST, no objects are selected: every entity in the current space is
            // listed, one line each, with only these properties.
            var doc = Active();
            using (var tr = doc.Database.TransactionManager.StartTransaction())
            {
                var space = (BlockTableRecord)tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForRead);
                foreach (ObjectId id in space)
                {
                    var e = (Entity)tr.GetObject(id, OpenMode.ForRead);
                    HostConsole.WriteLine(string.Format(CultureInfo.InvariantCulture, "{0} {1} layer={2} color={3} lineweight={4} visible={5}",
                        e.Handle, e.GetType().Name, e.Layer, e.Color, e.LineWeight, e.Visible ? "yes" : "no"));
                }
                tr.Commit();
            }
        }
    }
}
