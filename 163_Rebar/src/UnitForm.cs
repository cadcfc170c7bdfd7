/*
 * Shows a fixed-size dialog that asks for a new structure's name. It holds the caller's list of
 * structures, and btnOK_Click refuses an empty name or one already in that list before setting
 * UnitName and closing with DialogResult.OK. Cancel closes through its button's DialogResult and
 * leaves UnitName null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Rebar
{
    /// <summary>
    /// Asks for the name of a new structure. It gets the structures already made, so OK refuses an empty name
    /// or one already in use; UnitName is the accepted name.
    /// </summary>
    public class UnitForm : Form
    {
        private readonly List<Unit> units;
        private readonly TextBox txtName = new TextBox { Left = 12, Top = 30, Width = 260 };
        /// <summary>
        /// Without a DialogResult on this button, a refused name leaves the dialog open for another
        /// try.
        /// </summary>
        private readonly Button btnOK = new Button { Text = "OK", Left = 116, Top = 64, Width = 75 };
        private readonly Button btnCancel = new Button { Text = "Cancel", Left = 197, Top = 64, Width = 75, DialogResult = DialogResult.Cancel };

        public string UnitName { get; private set; }

        public UnitForm(List<Unit> units)
        {
            // This keeps a reference to the caller's list rather than a copy, so the duplicate
            // check sees the list as it is when OK is pressed.
            this.units = units;
            Text = "Create Structure";
            ClientSize = new System.Drawing.Size(284, 100);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(new Label { Text = "Name", Left = 12, Top = 10, AutoSize = true });
            Controls.AddRange(new Control[] { txtName, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            btnOK.Click += btnOK_Click;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string name = txtName.Text.Trim();
            if (name == "")
            {
                MessageBox.Show("Enter a name.", Text);
                return;
            }
            // The match is exact and case-sensitive against the trimmed name, so "Pier" is refused
            // when "Pier" exists but "pier" is accepted.
            if (units.Any(u => u.Name == name))
            {
                MessageBox.Show(name + " already exists.", Text);
                return;
            }
            UnitName = name;
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
