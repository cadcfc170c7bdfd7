using System;
using System.Drawing;
using System.Windows.Forms;

namespace APP.Bradelio.AppStarter
{
    /// <summary>
    /// The window of a start with APPSTARTER=NAME (declared nowhere; written from Application's call): it names the
    /// application the starter was asked for (Application.AppStartName) and stays until closed; closing it ends the
    /// program, as the editor's Exit does.
    /// </summary>
    internal class AppStarterForm : Form
    {
        private APP.Application App;
        internal Label lblAppName;
        internal Button btnClose;

        internal AppStarterForm(APP.Application app)
        {
            App = app;
            lblAppName = new Label();
            btnClose = new Button();
            SuspendLayout();
            lblAppName.Location = new Point(12, 12);
            lblAppName.Size = new Size(300, 20);
            lblAppName.Name = "lblAppName";
            lblAppName.Text = App.AppStartName;
            btnClose.Location = new Point(237, 40);
            btnClose.Size = new Size(75, 26);
            btnClose.Name = "btnClose";
            btnClose.Text = "&Close";
            btnClose.Click += new EventHandler(btnClose_Click);
            ClientSize = new Size(324, 76);
            Controls.Add(lblAppName);
            Controls.Add(btnClose);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.CenterScreen;
            Name = "AppStarterForm";
            Text = "Bradelio UI - " + App.AppStartName;
            FormClosed += new FormClosedEventHandler(AppStarterForm_FormClosed);
            ResumeLayout(false);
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
