/*
 * Collects a project folder path, typed or picked with a folder browser, and on OK stores it as a
 * DirectoryInfo in a public field that the caller reads after the dialog closes.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace DrainageIndexSwapper
{
    /// <summary>
    /// Picks the project folder whose drainage cross-section files (drxsrd*.dgn) are processed; OK keeps the folder in
    /// projectDirectoryInfo.
    /// </summary>
    public partial class FormMain : Form
    {
        /// <summary>
        /// Stays null unless OK succeeds, so after Cancel or closing the window it is still null.
        /// </summary>
        public DirectoryInfo projectDirectoryInfo;

        public FormMain()
        {
            InitializeComponent();
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                dialog.SelectedPath = textBoxProjectDirectory.Text;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    textBoxProjectDirectory.Text = dialog.SelectedPath;
            }
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            // Whitespace-only input is refused and the dialog stays open. The folder is not
            // checked for existence, so a path that does not exist still comes back as a
            // DirectoryInfo.
            if (textBoxProjectDirectory.Text.Trim().Length == 0)
            {
                MessageBox.Show("Select a project folder");
                return;
            }
            projectDirectoryInfo = new DirectoryInfo(textBoxProjectDirectory.Text.Trim());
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
