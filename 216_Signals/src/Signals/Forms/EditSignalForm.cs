/*
 * Windows Forms dialog that hosts the WPF EditSignal panel in an ElementHost, with Close and Save
 * Pattern buttons below it and a dark theme applied on load when Windows is in dark mode.
 */
using System;
using System.Windows.Forms;
using Bentley.RalmeNo.GeometryModel.SDK;
using Signals.Draw;

namespace Signals.Forms
{
    public partial class EditSignalForm : Form
    {
        public EditSignalForm()
        {
            InitializeComponent();
            // Creating the panel here fixes which signal it edits to the element selected at this
            // moment.
            elementHost.Child = new EditSignal();
        }

        private void EditSignalForm_FormClosed(object sender, FormClosedEventArgs e)
        {
        }

        private void EditSignalForm_FormClosing(object sender, FormClosingEventArgs e)
        {
        }

        private void buttonSavePattern_Click(object sender, EventArgs e)
        {
            if (Draw.EditSignal.SelectedElement == null)
            {
                MessageBox.Show("You must select a signal to save pattern", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            // The signal is looked up again from the current selection, so the saved pattern
            // follows the selection at click time rather than the one the panel was created with.
            SignalItemType sit = SignalItemType.GetSignal(Draw.EditSignal.SelectedElement);
            SaveSignalPatternForm ssf = new SaveSignalPatternForm(sit);
            ssf.StartPosition = FormStartPosition.CenterParent;

            ssf.ShowDialog();
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            // Closing with OK lets a caller of ShowDialog treat the form as confirmed.
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        private void EditSignalForm_Load(object sender, EventArgs e)
        {
            if (Common.ThemeUtility.IsWindowsInDarkMode())
                Common.ThemeUtility.SetDarkTheme(this);
        }
    }
}
