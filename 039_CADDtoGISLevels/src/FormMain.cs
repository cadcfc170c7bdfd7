using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace CADDtoGISLevels
{
    /// <summary>
    /// Picks the sheets to process: the project folder's sheet models (read by GISSheetInfo) are listed, and the
    /// ticked ones are handed back in sheetsToProcess with the folder in projectPath when OK is pressed.
    /// </summary>
    public partial class FormMain : Form
    {
        public List<GISSheetInfo.GISSheetInfo> sheetsToProcess = new List<GISSheetInfo.GISSheetInfo>();
        public string projectPath = string.Empty;
        private List<GISSheetInfo.GISSheetInfo> sheets = new List<GISSheetInfo.GISSheetInfo>();

        public FormMain()
        {
            InitializeComponent();
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                dialog.SelectedPath = textBoxProjectPath.Text;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    textBoxProjectPath.Text = dialog.SelectedPath;
                    LoadSheets();
                }
            }
        }

        private void buttonLoad_Click(object sender, EventArgs e)
        {
            LoadSheets();
        }

        /// <summary>Lists the sheets of the folder's design files, all ticked.</summary>
        private void LoadSheets()
        {
            projectPath = textBoxProjectPath.Text;
            sheets = GISSheetInfo.GISSheetInfo.LoadFolderSheetInformation(projectPath);
            checkedListBoxSheets.Items.Clear();
            foreach (GISSheetInfo.GISSheetInfo sheet in sheets)
                checkedListBoxSheets.Items.Add(sheet.shortFilename + " [" + sheet.modelName + "] " + sheet.sheetNumber + " " + sheet.modelDescription, true);
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            projectPath = textBoxProjectPath.Text;
            sheetsToProcess = new List<GISSheetInfo.GISSheetInfo>();
            foreach (int index in checkedListBoxSheets.CheckedIndices)
                sheetsToProcess.Add(sheets[index]);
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
