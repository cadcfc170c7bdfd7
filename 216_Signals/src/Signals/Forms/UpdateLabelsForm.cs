// The modal dialog Program.LoadUpdateLabelsForm opens: it hosts the UpdateLabels panel and
// reads its two check boxes; Update deletes the unused labels and/or refreshes the labels' content.
using System;
using System.Windows.Forms;
using Common.Drawing;

namespace Signals
{
    public partial class UpdateLabelsForm : Form
    {
        private readonly Forms.UpdateLabels updateLabels;

        public UpdateLabelsForm()
        {
            InitializeComponent();
            updateLabels = new Forms.UpdateLabels();
            elementHost.Child = updateLabels;
        }

        private void buttonUpdate_Click(object sender, EventArgs e)
        {
            if (updateLabels.DeleteUnusedLabels.IsChecked == true)
                LabelUtility.DeleteUnusedLabels();
            if (updateLabels.UpdateContentLabels.IsChecked == true)
                LabelUtility.UpdateContentLabels();
            DialogResult = DialogResult.OK;
            Close();
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void UpdateLabelsForm_Load(object sender, EventArgs e)
        {
            if (Common.ThemeUtility.IsWindowsInDarkMode())
                Common.ThemeUtility.SetDarkTheme(this);
        }
    }
}
