// The pattern chooser PlaceSignalForm's From Pattern opens: it lists the signal pattern
// database's patterns; OK leaves the chosen name in the PatternName setting, which the caller then loads.
using System;
using System.Windows.Forms;

namespace Signals
{
    /// <summary>
    /// OK hands the chosen pattern's name back through the PatternName setting rather than through
    /// a property.
    /// </summary>
    public class SelectSignalPatternForm : Form
    {
        private readonly ListBox listPatterns = new ListBox();
        private readonly Button buttonOK = new Button();
        private readonly Button buttonCancel = new Button();

        /// <summary>
        /// The pattern objects themselves are listed; the ListBox shows each one through its
        /// ToString.
        /// </summary>
        public SelectSignalPatternForm()
        {
            Text = "Select Signal Pattern";
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(320, 300);
            listPatterns.Dock = DockStyle.Fill;
            // A double-click runs the same check as OK, so double-clicking empty space with
            // nothing selected does nothing.
            listPatterns.DoubleClick += buttonOK_Click;
            Panel panelButtons = new Panel { Dock = DockStyle.Bottom, Height = 36 };
            buttonOK.Text = "OK";
            buttonOK.Location = new System.Drawing.Point(150, 6);
            buttonOK.Click += buttonOK_Click;
            buttonCancel.Text = "Cancel";
            buttonCancel.Location = new System.Drawing.Point(235, 6);
            buttonCancel.DialogResult = DialogResult.Cancel;
            panelButtons.Controls.Add(buttonOK);
            panelButtons.Controls.Add(buttonCancel);
            Controls.Add(listPatterns);
            Controls.Add(panelButtons);
            AcceptButton = buttonOK;
            CancelButton = buttonCancel;

            // The list is filled once, in database order, when the dialog is created.
            foreach (SignalPattern pattern in SignalPatternDatabase.Instance.SignalPatterns)
                listPatterns.Items.Add(pattern);
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            SignalPattern pattern = listPatterns.SelectedItem as SignalPattern;
            // With nothing selected, OK leaves the dialog open and the setting unchanged.
            if (pattern == null)
                return;
            // The name must be stored before DialogResult is set, since setting it on a modal
            // dialog ends ShowDialog.
            Properties.Settings.Default.PatternName = pattern.Name;
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
