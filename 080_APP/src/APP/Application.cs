/*
 * Builds the application from its startup form: it finds the assembly's folder, loads settings,
 * and reads the first startup argument as the handle of an external window. Only when that handle
 * is nonzero and the message connection opens does it create the main toolbar form. It also
 * positions and refocuses the main form, any child form and any message box, so the visible dialog
 * stays on top. Every message-box overload funnels into one five-argument method, which falls back
 * to the standard MessageBox if the custom box fails.
 */
using System;
using System.Windows.Forms;
using System.IO;

using BRIVABEX.Helpers;
using BRIVABEX.Dialogs.MessageBoxEx;
using BRIVABEX.Dialogs.WorkingDialog;

using APP.Signals.Forms;

namespace APP
{
    public class Application
    {
        internal ApplicationStartupForm StartupForm;
        internal string[] StartupArgs;
        internal string AssemblyFolderPath = "";

        internal ApplicationMessages Messages;
        internal ApplicationSettings Settings;

        internal MainToolbar MainForm;
        internal Form ChildForm;
        internal MessageBoxEx MessageBoxEx;
        internal WorkingDialogThreadWrapper WorkingDialog;

        public Application(ApplicationStartupForm startup_form )
        {
            this.StartupForm = startup_form;
            this.StartupArgs = startup_form.Arguments;
            // Any failure here ends the constructor early, leaving Messages and MainForm null, so
            // SendMessage and PostMessage then do nothing.
            try
            {
                AssemblyHelper assemblyHelper = new AssemblyHelper();
                string assembly_path = assemblyHelper.GetAssembly().Location;
                FileInfo fileInfo = new FileInfo(assembly_path);
                AssemblyFolderPath = fileInfo.DirectoryName;
                Settings = new ApplicationSettings(this);
                Settings.LoadSettingsDocument();
            }
            catch
            {
                return;
            }
            IntPtr dll_window_handle = (IntPtr)0;
            bool has_valid_dll_window_handle = false;
            try
            {
                // get dll window handle
                if (this.StartupArgs.Length >= 1)
                {
                    // The argument is parsed as a long and cast to a handle; a non-numeric
                    // argument throws and is swallowed, and a missing argument or "0" leaves the
                    // handle at zero, so no connection is made.
                    dll_window_handle = (IntPtr)long.Parse(this.StartupArgs[0]);
                }
                if (dll_window_handle != (IntPtr)0)
                {
                    has_valid_dll_window_handle = true;
                }

            }
            catch
            {
            }
            if (has_valid_dll_window_handle == true)
            {
                // create the connection
                try
                {
                    Messages = new ApplicationMessages(this,dll_window_handle);
                    StartupForm.StartAbortTimer(dll_window_handle);
                }
                catch
                {
                    return;
                }
                LoadMainForm();
            }
        }
        

        internal void LoadMainForm()
        {
            // Only the first call builds the form; later calls have no effect.
            if (MainForm == null)
            {
                try
                {
                    this.MainForm = new MainToolbar(this);
                    MainForm.StartPosition = FormStartPosition.Manual;
                    // Showing the form off-screen first gives it a handle to pass in
                    // SetAppWindowOwned before it moves to its visible spot at (160, 100).
                    MainForm.SetDesktopLocation(-1000, -1000);
                    MainForm.Show();
                    SendMessage("SetAppWindowOwned:" + MainForm.Handle.ToString());
                    MainForm.SetDesktopLocation(160, 100);
                    SendMessage("SetFocus:" + MainForm.Handle.ToString());
                }
                catch (Exception e)
                {
                    string message = "Exception occurred trying to load main form:\n\n";
                    message += e.Message;
                    MessageBox.Show(message);
                }
            }
        }

        internal void ExitApplication()
        {
            StartupForm.Close();
        }

        internal void ShowChildForm(object form_object)
        {
            this.ChildForm = form_object as Form;
            SendMessage("SetAppWindowOwned:" + ChildForm.Handle.ToString());
            System.Drawing.Point parent_location = MainForm.Location;
            // The child is placed 15 px right of the main form and a third of its height down: a
            // main form at (100, 200) that is 300 px tall puts the child at (115, 300).
            parent_location.X = parent_location.X + 15;
            parent_location.Y = parent_location.Y + MainForm.Size.Height / 3;
            ChildForm.StartPosition = FormStartPosition.Manual;
            ChildForm.Location = parent_location;
            ChildForm.Show();
        }

        internal void MainFormActivated()
        {
            // Focus passes to the child form first and then to the message box, so when both are
            // visible the message box ends up holding focus.
            if (MainForm != null && MainForm.Visible == true)
            {
                if (ChildForm != null && ChildForm.Visible == true)
                {
                    ChildForm.Focus();
                }
                if (this.MessageBoxEx != null && MessageBoxEx.Visible == true)
                {
                    MessageBoxEx.Focus();
                }
            }
        }

        internal void ChildFormActivated()
        {
            if (ChildForm != null && ChildForm.Visible == true)
            {
                if (MessageBoxEx != null && MessageBoxEx.Visible == true)
                {
                    MessageBoxEx.Focus();
                }
            }
        }

        internal void ChildFormClosed()
        {
            this.ChildForm = null;

            // this is needed so the form will receive keystrokes from the host app after losing focus once
            int w, h;
            System.Drawing.Size p = MainForm.Size;
            w = p.Width;
            h = MainForm.Size.Height;
            MainForm.Size = new System.Drawing.Size(w + 1, h + 1);
            MainForm.Size = new System.Drawing.Size(w, h);
        }

        internal string SendMessage(string message)
        {
            if (Messages == null)
            {
                return "";
            }
            return Messages.SendMessage(message);
        }
        internal void PostMessage(string message)
        {
            if (Messages == null)
            {
                return;
            }
            Messages.PostMessage(message);
        }

        internal void ShowMessageBox(string message)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
        internal void ShowMessageBox(string message, MessageBoxIcon icon)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, icon);
        }
        internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            // These overloads default the caption and make the first button the default.
            return ShowMessageBox(message, "Peltelin.Signals", buttons, icon, 1);
        }
        internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
        {
            return ShowMessageBox(message, "Peltelin.Signals", buttons, icon, default_button);
        }
        internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return ShowMessageBox(message, caption, buttons, icon, 1);
        }
        internal string ShowQuestionBox(string message, string caption, MessageBoxButtons buttons)
        {
            return ShowMessageBox(message, caption, buttons, MessageBoxIcon.Question, 1);
        }

        internal void ShowWarningBox(string message)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        internal void ShowExceptionBox(Exception ex)
        {
            try
            {
                // The stack trace follows the message after a blank line; if the warning path
                // throws, the standard MessageBox shows the same text.
                ShowWarningBox(ex.Message+"\n\n"+ex.StackTrace);
            }
            catch
            {
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
            }
        }

        internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
        {
            string result = "";
            try
            {
                this.MessageBoxEx = null;
                // A new box is created on every call, and the field holds it only while it is
                // shown, so the activation handlers can bring it back to the front.
                this.MessageBoxEx = MessageBoxExManager.CreateMessageBox(null);
                MessageBoxEx.Caption = caption;
                MessageBoxEx.Text = message;
                MessageBoxEx.AddButtons(buttons);
                MessageBoxEx.SetDefaultButton(default_button);
                try
                {
                    // The icon is mapped by its enum name, and a name with no match in
                    // MessageBoxExIcon throws here and falls back to Information.
                    object icon_object = System.Enum.Parse(typeof(MessageBoxExIcon), icon.ToString());
                    MessageBoxEx.Icon = (MessageBoxExIcon)icon_object;
                }
                catch
                {
                    MessageBoxEx.Icon = MessageBoxExIcon.Information;
                }
                MessageBoxEx.SetApplicationObject(this);
                MessageBoxEx.DoLayout();
                int x = 0, y = 0;
                // The box is centred over the child form 55 px below its top, or otherwise centred
                // over the main form 15 px above it; a main form at x = 100 and 400 px wide with a
                // 200 px box gives x = 100 + 200 - 100 = 200.
                if (ChildForm != null && ChildForm.Visible == true)
                {
                    x = ChildForm.Location.X + ChildForm.Width / 2 - MessageBoxEx.Width / 2;
                    y = ChildForm.Location.Y + 55;
                }
                else
                {
                    x = MainForm.Location.X + MainForm.Width / 2 - MessageBoxEx.Width / 2;
                    y = MainForm.Location.Y - 15;
                }
                MessageBoxEx.Location = new System.Drawing.Point(x, y);
                result = MessageBoxEx.Show(this.StartupForm);
            }
            catch
            {
                // In the fallback the result is the DialogResult name, such as "OK".
                DialogResult dr = MessageBox.Show(message, caption, buttons, icon);
                result = dr.ToString();
            }
            // release the message box object
            this.MessageBoxEx = null;
            return result;
        }
    }
}
