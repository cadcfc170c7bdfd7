/*
 * A dialog that takes a revision number and, on OK, switches the main form into revision mode with
 * it. The caller supplies the starting text in next_level. OK trims the entry, rejects a blank one
 * with a message, stores it as the main form's RevisionNumber and turns RevisionMode on. It then
 * asks the main form to redo its layout and closes. Cancel, Esc or the close box leave the main
 * form untouched.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX
{
    /// <summary>
    /// The Revisions menu's Start dialog (declared nowhere; written from its call): the revision number, starting at
    /// the next revision level (Revisions.GetNextRevisionLevel); OK puts the navigator in revision mode with that number
    /// (the sheets then chosen are revised when the revisions are applied); Cancel leaves it.
    /// </summary>
    internal class RevisionDialog : System.Windows.Forms.Form
    {
        private Application App;
        private Label lblRevision;
        internal TextBox txtRevision;
        internal Button btnOK;
        internal Button btnCancel;

        /// <summary>
        /// next_level is shown as given and is only a suggestion the user can overwrite; a null
        /// value leaves the box empty.
        /// </summary>
        internal RevisionDialog(Application app, string next_level)
        {
            App = app;
            lblRevision = new Label();
            txtRevision = new TextBox();
            btnOK = new Button();
            btnCancel = new Button();
            SuspendLayout();
            lblRevision.Location = new Point(12, 15);
            lblRevision.Size = new Size(110, 20);
            lblRevision.Text = "Revision number";
            txtRevision.Location = new Point(125, 12);
            txtRevision.Size = new Size(60, 20);
            txtRevision.Name = "txtRevision";
            txtRevision.Text = next_level;
            btnOK.Location = new Point(60, 44);
            btnOK.Size = new Size(75, 26);
            btnOK.Name = "btnOK";
            btnOK.Text = "&OK";
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Location = new Point(141, 44);
            btnCancel.Size = new Size(75, 26);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "&Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new Size(228, 80);
            Controls.Add(lblRevision);
            Controls.Add(txtRevision);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Name = "RevisionDialog";
            Text = "Start Revisions";
            Activated += new EventHandler(RevisionDialog_Activated);
            Closed += new EventHandler(RevisionDialog_Closed);
            ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Only blank input is refused: any other text, such as "B" or "12", is accepted as
            // typed, with surrounding spaces dropped, so " 3 " is stored as "3".
            string number = txtRevision.Text.Trim();
            if (number == "")
            {
                App.ShowMessageBox("Enter a revision number.");
                return;
            }
            // The number is stored before the mode is switched on, and DoLayout follows both, so
            // the number and the mode are already set when the main form is laid out again.
            App.MainForm.RevisionNumber = number;
            App.MainForm.RevisionMode = true;
            App.MainForm.DoLayout();
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void RevisionDialog_Activated(object sender, EventArgs e)
        {
            App.ChildFormActivated();
        }

        private void RevisionDialog_Closed(object sender, EventArgs e)
        {
            App.ChildFormClosed();
        }
    }
}
