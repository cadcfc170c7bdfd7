// Part of the Autodesk host stand-in's program (acad.exe), for tests: lets a test answer the forms a command
// opens, so no modal form waits for a click. While it lives, a WinForms timer on the creating thread (it ticks
// inside a command's modal loop) hands each newly shown form of a registered type to the test's action, and
// closes message boxes (OK, or the test's answer), keeping their text in Messages; answers file dialogs with the test's file name (null cancels). Create it on the thread that runs the commands.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Acad
{
    public sealed class ModalDriver : IDisposable
    {
        private readonly Timer timer = new Timer { Interval = 30 };
        private readonly List<(Type type, Action<Form> action)> handlers = new List<(Type, Action<Form>)>();
        private readonly HashSet<Form> seen = new HashSet<Form>();
        private Func<string, DialogResult> messageBoxAnswer = text => DialogResult.OK;
        private Func<FileDialog, string> fileDialogAnswer = d => null;

        /// <summary>Forms already open when the driver is made are left alone.</summary>
        public ModalDriver()
        {
            foreach (Form f in Application.OpenForms) seen.Add(f);
            timer.Tick += (s, e) => Tick();
            timer.Start();
        }

        /// <summary>Texts of the message boxes shown (and closed) so far, in order.</summary>
        public List<string> Messages { get; } = new List<string>();

        /// <summary>Answers each message box with the result the function gives for its text (OK unless set).</summary>
        public ModalDriver OnMessageBox(Func<string, DialogResult> answer)
        {
            messageBoxAnswer = answer;
            return this;
        }

        /// <summary>Answers each open/save file dialog with the file name the function gives (null cancels it).</summary>
        public ModalDriver OnFileDialog(Func<FileDialog, string> answer)
        {
            fileDialogAnswer = answer;
            return this;
        }

        /// <summary>Runs action on each form of type T once it is shown.</summary>
        public ModalDriver On<T>(Action<T> action) where T : Form
        {
            handlers.Add((typeof(T), f => action((T)f)));
            return this;
        }

        private void Tick()
        {
            foreach (var f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (!f.Visible || seen.Contains(f)) continue;
                if (f.GetType().Name == "MessageBoxForm")
                {
                    seen.Add(f);
                    var field = f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
                    string message = field?.GetValue(f) as string ?? f.Text;
                    Messages.Add(message);
                    // Clicking the box's own button closes it as a user does; closing it from outside leaves
                    // Mono's later file dialogs answering Cancel unseen.
                    DialogResult answer = messageBoxAnswer(message);
                    Button button = f.Controls.OfType<Button>().FirstOrDefault(b => b.DialogResult == answer);
                    if (button != null)
                        button.PerformClick();
                    else
                    {
                        f.DialogResult = answer;
                        f.Close();
                    }
                    continue;
                }
                var dialog = f.GetType().GetField("owner", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(f) as FileDialog;
                if (dialog != null)
                {
                    seen.Add(f);
                    string fileName = fileDialogAnswer(dialog);
                    if (fileName == null)
                        CallBase(dialog, "OnClickCancelButton", null, EventArgs.Empty);
                    else
                    {
                        Field<ComboBox>(dialog, "fileNameComboBox").Text = fileName;
                        CallBase(dialog, "OnClickOpenSaveButton", null, EventArgs.Empty);
                    }
                    continue;
                }
                var h = handlers.FirstOrDefault(x => x.type.IsInstanceOfType(f));
                if (h.action == null) continue;
                seen.Add(f);
                h.action(f);
            }
        }

        /// <summary>Calls a form's or control's private member (an event handler, a field's value) by name.</summary>
        public static object Call(object target, string method, params object[] args) =>
            target.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)
                .Invoke(target, args);

        private static void CallBase(object target, string method, params object[] args)
        {
            for (var t = target.GetType(); t != null; t = t.BaseType)
            {
                var m = t.GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly);
                if (m != null) { m.Invoke(target, args); return; }
            }
            throw new MissingMethodException(target.GetType().Name, method);
        }

        public static T Field<T>(object target, string name)
        {
            for (var t = target.GetType(); t != null; t = t.BaseType)
            {
                var f = t.GetField(name, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
                if (f != null) return (T)f.GetValue(target);
            }
            throw new MissingFieldException(target.GetType().Name, name);
        }

        public void Dispose()
        {
            timer.Stop();
            timer.Dispose();
        }
    }
}
