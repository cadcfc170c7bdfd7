/*
 * A fixed About dialog built in code. A label shows the full version text, and a read-only
 * scrolling box shows the licensing object's information and licence file path. OK closes the
 * dialog.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.Dialogs
{
    /// <summary>
    /// The About box of the editor's Help menu and the toolbars' context menu (declared nowhere; written from their
    /// calls): the program's version and the licence it runs under (ApplicationLicensing.LicenseInformation and its
    /// file); OK closes it.
    /// </summary>
    internal class AboutDialog : Form
    {
        private APP.Application App;
        internal Label lblVersion;
        internal TextBox txtLicense;
        internal Button btnOK;

        internal AboutDialog(APP.Application app)
        {
            App = app;
            lblVersion = new Label();
            txtLicense = new TextBox();
            btnOK = new Button();
            SuspendLayout();
            lblVersion.Location = new Point(12, 12);
            lblVersion.Size = new Size(400, 20);
            lblVersion.Name = "lblVersion";
            lblVersion.Text = APP.Versioning.VersionInformation.FullVersion;
            txtLicense.Location = new Point(12, 38);
            txtLicense.Size = new Size(400, 110);
            txtLicense.Multiline = true;
            txtLicense.ReadOnly = true;
            txtLicense.ScrollBars = ScrollBars.Vertical;
            txtLicense.Name = "txtLicense";
            // With no application or licensing object, the licence box stays empty instead of
            // failing on a null reference.
            if (App != null && App.Licensing != null)
            {
                // The two line breaks leave a blank line between the information and the path in
                // the multiline box.
                txtLicense.Text = App.Licensing.LicenseInformation + "\r\n\r\n" + App.Licensing.LicenseFilePath;
            }
            btnOK.Location = new Point(170, 156);
            btnOK.Size = new Size(84, 26);
            btnOK.Name = "btnOK";
            btnOK.Text = "&OK";
            // The button's DialogResult already closes a modal dialog; the Click handler's Close
            // also closes one shown modelessly with Show.
            btnOK.DialogResult = DialogResult.OK;
            btnOK.Click += new EventHandler(btnOK_Click);
            // Enter triggers OK; no CancelButton is set, so Escape does not close the dialog.
            AcceptButton = btnOK;
            ClientSize = new Size(424, 192);
            Controls.Add(lblVersion);
            Controls.Add(txtLicense);
            Controls.Add(btnOK);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Name = "AboutDialog";
            Text = "About Bradelio UI";
            ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
