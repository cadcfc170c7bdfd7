/*
 * Shows a fixed-size dialog that asks for a unit's name and how many are required, then hands both
 * back to the caller. The constructor seeds the count, and btnOK_Click checks the name before
 * filling SubUnitName and SubUnitNumRequired and closing with DialogResult.OK. Cancel closes
 * through the button's own DialogResult and leaves both properties unset.
 */
using System;
using System.Windows.Forms;

namespace Rebar
{
    /// <summary>
    /// Asks for a new unit's name and how many are required (starting at the count it is given).
    /// </summary>
    public class SubUnitForm : Form
    {
        private readonly TextBox txtName = new TextBox { Left = 12, Top = 30, Width = 260 };
        private readonly NumericUpDown numRequired = new NumericUpDown { Left = 12, Top = 80, Width = 80, Minimum = 1, Maximum = 10000 };
        private readonly Button btnOK = new Button { Text = "OK", Left = 116, Top = 112, Width = 75 };
        private readonly Button btnCancel = new Button { Text = "Cancel", Left = 197, Top = 112, Width = 75, DialogResult = DialogResult.Cancel };

        public string SubUnitName { get; private set; }
        public int SubUnitNumRequired { get; private set; }

        public SubUnitForm(int numberRequired)
        {
            Text = "Add Unit";
            ClientSize = new System.Drawing.Size(284, 148);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            // NumericUpDown rejects a Value below its Minimum, so a seed of 0 or less is raised to
            // 1 (for example 0 gives 1).
            numRequired.Value = Math.Max(1, numberRequired);
            Controls.Add(new Label { Text = "Name", Left = 12, Top = 10, AutoSize = true });
            Controls.Add(new Label { Text = "Number required", Left = 12, Top = 60, AutoSize = true });
            Controls.AddRange(new Control[] { txtName, numRequired, btnOK, btnCancel });
            // btnOK has no DialogResult of its own, so Enter or a click only runs btnOK_Click, and
            // a refused name keeps the dialog open.
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            btnOK.Click += btnOK_Click;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The name is trimmed first, so a name of only spaces counts as empty and is refused.
            string name = txtName.Text.Trim();
            if (name == "")
            {
                MessageBox.Show("Enter a name.", Text);
                return;
            }
            SubUnitName = name;
            SubUnitNumRequired = (int)numRequired.Value;
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
