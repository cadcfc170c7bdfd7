// Part of the Bentley host stand-in's program (ustation.exe), for tests: lets a test answer the forms and dialogs a
// key-in opens, so no modal form waits for a click. While it lives, a WinForms timer on the creating thread (it ticks
// inside a key-in's modal loop) hands each newly shown form of a registered type to the test's action, answers file
// dialogs with the test's file name (null cancels), and closes message boxes (OK, or the
// test's answer), keeping their text in Messages.
// Create it on the thread that runs the key-ins.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Ustation
{
    public sealed class ModalDriver : IDisposable
    {
        private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
        private readonly Timer timer = new Timer { Interval = 30 };
        private readonly List<KeyValuePair<Type, Action<Form>>> handlers = new List<KeyValuePair<Type, Action<Form>>>();
        private readonly HashSet<Form> seen = new HashSet<Form>();
        private Func<FileDialog, string> fileDialogAnswer = d => null;
        private Func<string, DialogResult> messageBoxAnswer = text => DialogResult.OK;

        public ModalDriver()
        {
            timer.Tick += (s, e) => Tick();
            timer.Start();
        }

        /// <summary>Texts of the message boxes shown (and closed) so far, in order.</summary>
        public List<string> Messages { get; } = new List<string>();

        /// <summary>Forms handed to actions so far, in order.</summary>
        public List<Form> Forms { get; } = new List<Form>();

        /// <summary>Runs action on each form of type T once it is shown.</summary>
        public ModalDriver On<T>(Action<T> action) where T : Form
        {
            handlers.Add(new KeyValuePair<Type, Action<Form>>(typeof(T), f => action((T)f)));
            return this;
        }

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

        private void Tick()
        {
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
            {
                if (!form.Visible || seen.Contains(form)) continue;
                if (form.GetType().Name == "MessageBoxForm")
                {
                    seen.Add(form);
                    FieldInfo text = form.GetType().GetField("msgbox_text", Any);
                    string message = text?.GetValue(form) as string ?? form.Text;
                    Messages.Add(message);
                    // Clicking the box's own button closes it as a user does; closing it from outside leaves
                    // Mono's later file dialogs answering Cancel unseen.
                    DialogResult answer = messageBoxAnswer(message);
                    Button button = form.Controls.OfType<Button>().FirstOrDefault(b => b.DialogResult == answer);
                    if (button != null)
                        button.PerformClick();
                    else
                    {
                        form.DialogResult = answer;
                        form.Close();
                    }
                    continue;
                }
                FileDialog dialog = form.GetType().GetField("owner", Any)?.GetValue(form) as FileDialog;
                if (dialog != null)
                {
                    seen.Add(form);
                    string fileName = fileDialogAnswer(dialog);
                    if (fileName == null)
                        Call(dialog, "OnClickCancelButton", null, EventArgs.Empty);
                    else
                    {
                        Field<ComboBox>(dialog, "fileNameComboBox").Text = fileName;
                        Call(dialog, "OnClickOpenSaveButton", null, EventArgs.Empty);
                    }
                    continue;
                }
                KeyValuePair<Type, Action<Form>> handler = handlers.FirstOrDefault(h => h.Key.IsInstanceOfType(form));
                if (handler.Value == null) continue;
                seen.Add(form);
                Forms.Add(form);
                handler.Value(form);
            }
        }

        /// <summary>Calls a form's or control's private member (an event handler) by name.</summary>
        public static object Call(object target, string method, params object[] args)
        {
            for (Type type = target.GetType(); type != null; type = type.BaseType)
            {
                MethodInfo info = type.GetMethod(method, Any | BindingFlags.DeclaredOnly);
                if (info != null) return info.Invoke(target, args);
            }
            throw new MissingMethodException(target.GetType().Name, method);
        }

        /// <summary>A form's or control's private field by name.</summary>
        public static T Field<T>(object target, string name)
        {
            for (Type type = target.GetType(); type != null; type = type.BaseType)
            {
                FieldInfo field = type.GetField(name, Any | BindingFlags.DeclaredOnly);
                if (field != null) return (T)field.GetValue(target);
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
