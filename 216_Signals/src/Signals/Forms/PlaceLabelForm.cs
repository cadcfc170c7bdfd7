// The modal dialog Program.LoadPlaceLabelForm opens: it hosts the PlaceLabel options panel,
// whose choices go straight to the settings; Place closes it and starts the label tool, which reads those settings.
using System;
using System.Windows.Forms;

namespace Signals
{
    public partial class PlaceLabelForm : Form
    {
        public PlaceLabelForm()
        {
            InitializeComponent();
            elementHost.Child = new Forms.PlaceLabel();
        }

        private void buttonPlace_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
            Draw.PlaceLabel.InstallNewInstance();
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void PlaceLabelForm_Load(object sender, EventArgs e)
        {
            if (Common.ThemeUtility.IsWindowsInDarkMode())
                Common.ThemeUtility.SetDarkTheme(this);
        }
    }
}
