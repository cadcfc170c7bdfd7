using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace BentleyFilePropertyReporter
{
    /// <summary>
    /// Picks the design files to report on: a folder (starting at folderPath) and a file type. OK lists the folder's
    /// files of that type in fileNames and keeps the folder in folderPath.
    /// </summary>
    public partial class FormMain : Form
    {
        public List<string> fileNames = new List<string>();
        public string folderPath = string.Empty;

        public FormMain()
        {
            InitializeComponent();
            comboBoxFileType.SelectedIndex = 0;
        }

        private void FormMain_Load(object sender, EventArgs e)
        {
            textBoxFolder.Text = folderPath;
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                dialog.SelectedPath = textBoxFolder.Text;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    textBoxFolder.Text = dialog.SelectedPath;
            }
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            folderPath = textBoxFolder.Text;
            fileNames = Directory.Exists(folderPath)
                ? Directory.GetFiles(folderPath, comboBoxFileType.Text).OrderBy(f => f, StringComparer.OrdinalIgnoreCase).ToList()
                : new List<string>();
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
