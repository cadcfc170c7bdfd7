/*
 * Builds the rename dialog entirely in code and returns its result through properties that are
 * read after it closes. The constructor fills the text box and counter from the node's text, and
 * OK checks the name before publishing the values.
 */
using System;
using System.Windows.Forms;

namespace Rebar
{
    /// <summary>
    /// Renames the tree node it gets. OldItemName is the node's text (a unit's reads "Name[count]"); for a unit
    /// (a node with a parent) the number required is asked too, starting at the count in the brackets.
    /// </summary>
    public class RenameForm : Form
    {
        private readonly TextBox txtName = new TextBox { Left = 12, Top = 30, Width = 260 };
        private readonly NumericUpDown numRequired = new NumericUpDown { Left = 12, Top = 80, Width = 80, Minimum = 1, Maximum = 10000 };
        private readonly Button btnOK = new Button { Text = "OK", Left = 116, Top = 112, Width = 75 };
        private readonly Button btnCancel = new Button { Text = "Cancel", Left = 197, Top = 112, Width = 75, DialogResult = DialogResult.Cancel };

        public string OldItemName { get; }
        public string NewItemName { get; private set; }
        public int SubUnitNumRequired { get; private set; }

        public RenameForm(TreeNode node)
        {
            OldItemName = node.Text;
            bool isSubUnit = node.Parent != null;
            // Text is split at '['. For example, "Beam[3]" gives "Beam" and "3]". Only the part
            // before the first '[' is offered for editing.
            string[] parts = node.Text.Split('[');
            txtName.Text = parts[0];
            // The count is used only for nodes with a parent and only when it parses to a number
            // above zero. Otherwise the counter stays at its minimum of 1.
            if (isSubUnit && parts.Length > 1 && int.TryParse(parts[1].TrimEnd(']'), out int count) && count > 0)
            {
                numRequired.Value = count;
            }
            Text = "Rename";
            ClientSize = new System.Drawing.Size(284, 148);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(new Label { Text = "New name", Left = 12, Top = 10, AutoSize = true });
            Controls.Add(new Label { Text = "Number required", Left = 12, Top = 60, AutoSize = true, Visible = isSubUnit });
            numRequired.Visible = isSubUnit;
            Controls.AddRange(new Control[] { txtName, numRequired, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            // Only OK has a handler. Cancel closes through its DialogResult and leaves NewItemName
            // unset.
            btnOK.Click += btnOK_Click;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string name = txtName.Text.Trim();
            // A blank or whitespace-only name keeps the dialog open and sets no result.
            if (name == "")
            {
                MessageBox.Show("Enter a name.", Text);
                return;
            }
            NewItemName = name;
            // SubUnitNumRequired is set even when the counter is hidden, so for a top-level node
            // it carries the counter's value.
            SubUnitNumRequired = (int)numRequired.Value;
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
