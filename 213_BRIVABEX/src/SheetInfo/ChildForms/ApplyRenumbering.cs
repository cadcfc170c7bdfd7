/*
 * A confirmation dialog for the renumbering. OK closes it and then asks the application's launched
 * renumbering process to apply the changes. Cancel, Esc or the close box only close it. Both its
 * Activated and Closed events are passed on to the application, so the application hears of every
 * activation and of the close however it happens.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
    /// <summary>
    /// The Renumbering menu's Finish dialog (declared nowhere; written from its calls): OK applies the renumbering to
    /// the design files (the launched renumbering process, LaunchProcess.Renumbering.ApplyRenumberingChanges) and
    /// closes.
    /// </summary>
    internal class ApplyRenumbering : System.Windows.Forms.Form
    {
        private Application App;
        internal Label lblText;
        internal Button btnOK;
        internal Button btnCancel;

        internal ApplyRenumbering(Application app)
        {
            App = app;
            lblText = new Label();
            btnOK = new Button();
            btnCancel = new Button();
            // Layout is suspended while the three controls are sized and added, and
            // ResumeLayout(false) ends that without forcing an immediate layout pass.
            SuspendLayout();
            lblText.Location = new Point(12, 12);
            lblText.Size = new Size(330, 32);
            lblText.Name = "lblText";
            lblText.Text = "Apply the renumbering changes to the design files?";
            btnOK.Location = new Point(186, 80);
            btnOK.Size = new Size(75, 26);
            btnOK.Name = "btnOK";
            btnOK.Text = "&OK";
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Location = new Point(267, 80);
            btnCancel.Size = new Size(75, 26);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "&Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new Size(354, 116);
            Controls.Add(lblText);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            // With a Manual start position and no Location set here, the form appears wherever its
            // Location is set before it is shown, or at the screen's top-left corner if nothing
            // sets it.
            StartPosition = FormStartPosition.Manual;
            Name = "ApplyRenumbering";
            Text = "Apply Renumbering";
            Activated += new EventHandler(ApplyRenumbering_Activated);
            Closed += new EventHandler(ApplyRenumbering_Closed);
            ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The dialog is closed first, so it is off screen before ApplyRenumberingChanges runs;
            // App is still held in the field, so the call works after Close.
            Close();
            App.LaunchProcess.Renumbering.ApplyRenumberingChanges();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void ApplyRenumbering_Activated(object sender, EventArgs e)
        {
            App.ChildFormActivated();
        }

        private void ApplyRenumbering_Closed(object sender, EventArgs e)
        {
            App.ChildFormClosed();
        }
    }
}
