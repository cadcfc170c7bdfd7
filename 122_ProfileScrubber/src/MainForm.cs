using System.Drawing;
using System.Windows.Forms;

namespace ProfileScrubber
{
    /// <summary>
    /// Asks the user to confirm the profile deletion: OK deletes, Cancel (or closing) keeps it.
    /// </summary>
    class MainForm : Form
    {
        private Label labelMessage;
        private Button buttonOK;
        private Button buttonCancel;

        public MainForm()
        {
            labelMessage = new Label
            {
                Text = "Delete the user profile? Close the CAD program first.",
                Location = new Point(12, 12),
                Size = new Size(300, 40)
            };
            buttonOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(156, 60) };
            buttonCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(237, 60) };

            Text = "Profile Scrubber";
            ClientSize = new Size(324, 95);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;
            AcceptButton = buttonOK;
            CancelButton = buttonCancel;
            Controls.AddRange(new Control[] { labelMessage, buttonOK, buttonCancel });
        }
    }
}
