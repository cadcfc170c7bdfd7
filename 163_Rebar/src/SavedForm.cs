using System.Windows.Forms;

namespace Rebar
{
    /// <summary>
    /// Asks whether to save unsaved changes before closing (or before the action it is given, "loading" or
    /// "clearing"): Yes, No or Cancel, returned as the form's DialogResult.
    /// </summary>
    public class SavedForm : Form
    {
        public SavedForm(string action = "closing")
        {
            Text = "Unsaved changes";
            ClientSize = new System.Drawing.Size(300, 90);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(new Label { Text = "Save changes before " + action + "?", Left = 12, Top = 14, AutoSize = true });
            Button yes = new Button { Text = "Yes", Left = 52, Top = 52, Width = 75, DialogResult = DialogResult.Yes };
            Button no = new Button { Text = "No", Left = 133, Top = 52, Width = 75, DialogResult = DialogResult.No };
            Button cancel = new Button { Text = "Cancel", Left = 214, Top = 52, Width = 75, DialogResult = DialogResult.Cancel };
            Controls.AddRange(new Control[] { yes, no, cancel });
            AcceptButton = yes;
            CancelButton = cancel;
        }
    }
}
