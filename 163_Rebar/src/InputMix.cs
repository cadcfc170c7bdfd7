/*
 * A fixed-size dialog that reads a length as feet, inches and a quarter-inch fraction. When OK is
 * pressed with valid input, it stores the length in decimal feet in total and closes with an OK
 * result. Enter triggers OK through AcceptButton. Cancel closes through CancelButton and leaves
 * total unset.
 */
using System;
using System.Windows.Forms;

namespace Rebar
{
    /// <summary>
    /// Enters a length as feet, inches and a fraction of an inch; total is the length in decimal feet, the form
    /// the card grid's length cells hold.
    /// </summary>
    public class InputMix : Form
    {
        private readonly TextBox txtFeet = new TextBox { Left = 12, Top = 30, Width = 60 };
        private readonly TextBox txtInches = new TextBox { Left = 84, Top = 30, Width = 60 };
        private readonly ComboBox cbFraction = new ComboBox { Left = 156, Top = 30, Width = 70, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Button btnOK = new Button { Text = "OK", Left = 70, Top = 66, Width = 75 };
        private readonly Button btnCancel = new Button { Text = "Cancel", Left = 151, Top = 66, Width = 75, DialogResult = DialogResult.Cancel };

        public string total { get; private set; }

        public InputMix()
        {
            Text = "Length";
            ClientSize = new System.Drawing.Size(240, 100);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            // The list order matters because the selected index times 0.25 gives the fraction in
            // inches: index 2 is "1/2", which is 0.5 inch.
            cbFraction.Items.AddRange(new object[] { "0", "1/4", "1/2", "3/4" });
            cbFraction.SelectedIndex = 0;
            Controls.Add(new Label { Text = "Feet", Left = 12, Top = 10, AutoSize = true });
            Controls.Add(new Label { Text = "Inches", Left = 84, Top = 10, AutoSize = true });
            Controls.Add(new Label { Text = "Fraction", Left = 156, Top = 10, AutoSize = true });
            Controls.AddRange(new Control[] { txtFeet, txtInches, cbFraction, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            btnOK.Click += btnOK_Click;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            double feet = 0, inches = 0;
            // An empty box counts as zero, and a negative value is rejected with the same message
            // as text that does not parse.
            if ((txtFeet.Text != "" && !double.TryParse(txtFeet.Text, out feet)) || (txtInches.Text != "" && !double.TryParse(txtInches.Text, out inches)) || feet < 0 || inches < 0)
            {
                MessageBox.Show("Feet and inches must be numbers.", Text);
                return;
            }
            double fraction = cbFraction.SelectedIndex * 0.25;
            // For example, 2 ft, 6 in and 1/2 gives 2 + 6.5 / 12 = 2.541666…, which is stored as
            // "2.5417".
            total = Math.Round(feet + (inches + fraction) / 12, 4).ToString();
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
