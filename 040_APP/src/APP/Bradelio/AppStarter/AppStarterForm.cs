/*
 * Builds by hand a small window that shows a start name and the program path the settings give for
 * it, with Start and Close buttons. The constructor resolves ExePath once and enables Start only
 * when that path is non-empty. Start launches the process and closes the window only if the launch
 * succeeds. Every close, by either button or by the window frame, runs the FormClosed handler,
 * which exits the application, so the window's lifetime is the program's.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace APP.Bradelio.AppStarter
{
    /// <summary>
    /// The window of a start with APPSTARTER=NAME (declared nowhere; written from Application's call and the settings'
    /// AppStarter section, which ApplicationSettings reads): it names the program the settings give for the name (the
    /// first existing AppPath of its AppStart node, through GetAppStartNode/GetAppStartExePath); Start runs it and
    /// closes the window, and a name without an existing program is reported. Closing the window ends the program.
    /// </summary>
    internal class AppStarterForm : Form
    {
        private APP.Application App;
        internal string ExePath = "";
        /// <summary>
        /// Holds what Process.Start returned; it stays null until Start succeeds, and Process.Start
        /// can itself return null when no new process is started.
        /// </summary>
        internal Process StartedProcess;
        internal Label lblAppName;
        internal Label lblExePath;
        internal Button btnStart;
        internal Button btnClose;

        internal AppStarterForm(APP.Application app)
        {
            App = app;
            lblAppName = new Label();
            lblExePath = new Label();
            btnStart = new Button();
            btnClose = new Button();
            SuspendLayout();
            lblAppName.Location = new Point(12, 12);
            lblAppName.Size = new Size(380, 20);
            lblAppName.Name = "lblAppName";
            lblAppName.Text = App.AppStartName;
            lblExePath.Location = new Point(12, 36);
            lblExePath.Size = new Size(380, 20);
            lblExePath.Name = "lblExePath";
            btnStart.Location = new Point(236, 64);
            btnStart.Size = new Size(75, 26);
            btnStart.Name = "btnStart";
            btnStart.Text = "&Start";
            btnStart.Click += new EventHandler(btnStart_Click);
            btnClose.Location = new Point(317, 64);
            btnClose.Size = new Size(75, 26);
            btnClose.Name = "btnClose";
            btnClose.Text = "&Close";
            btnClose.Click += new EventHandler(btnClose_Click);
            ClientSize = new Size(404, 100);
            Controls.Add(lblAppName);
            Controls.Add(lblExePath);
            Controls.Add(btnStart);
            Controls.Add(btnClose);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.CenterScreen;
            Name = "AppStarterForm";
            Text = "Bradelio UI - " + App.AppStartName;
            FormClosed += new FormClosedEventHandler(AppStarterForm_FormClosed);
            ResumeLayout(false);

            // Without settings, ExePath keeps its empty default, which leaves the path label blank
            // and Start disabled.
            if (App.Settings != null)
            {
                ExePath = App.Settings.GetAppStartExePath(App.Settings.GetAppStartNode(App.AppStartName));
            }
            lblExePath.Text = ExePath;
            btnStart.Enabled = ExePath != "";
        }

        private void btnStart_Click(object sender, EventArgs e)
        {
            // Repeats the constructor's check so that Process.Start is never called with an empty
            // path.
            if (ExePath == "")
            {
                MessageBox.Show("No program found for " + App.AppStartName + ".", "Bradelio UI");
                return;
            }
            try
            {
                StartedProcess = Process.Start(ExePath);
            }
            catch (Exception ex)
            {
                // A failed launch returns before Close and leaves the window open, because closing
                // here would end the application through FormClosed.
                MessageBox.Show("Unable to start " + ExePath + ":\n\n" + ex.Message, "Bradelio UI");
                return;
            }
            Close();
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void AppStarterForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            App.ExitApplication();
        }
    }
}
