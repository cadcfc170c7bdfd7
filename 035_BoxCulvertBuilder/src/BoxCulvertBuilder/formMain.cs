/*
 * A file-picking dialog: Browse fills the text box from an open-file dialog limited to .xlsx
 * files, and OK closes with DialogResult.OK only when the text box names an existing file. A
 * caller reading textBoxFilename after OK therefore gets a path that existed at that moment.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace BoxCulvertBuilder
{
    /// <summary>Picks the box culvert workbook (.xlsx) the box is read from; OK accepts the name in textBoxFilename of an existing file only.</summary>
    public partial class formMain : Form
    {
        public formMain()
        {
            InitializeComponent();
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = "Excel workbooks (*.xlsx)|*.xlsx";
                dialog.Title = "Box culvert data file";
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    textBoxFilename.Text = dialog.FileName;
            }
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            // File.Exists also returns false for an empty or malformed path, so those keep the
            // dialog open with the same message.
            if (!File.Exists(textBoxFilename.Text))
            {
                MessageBox.Show("Choose an existing box culvert workbook (.xlsx)", "Box culvert data file", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            DialogResult = DialogResult.OK;
            Close();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
