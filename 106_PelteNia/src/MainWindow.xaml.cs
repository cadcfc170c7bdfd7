/*
 * Lets the user build a list of drawing files, pick two spreadsheet output paths, and start one of
 * two imports over the checked drawings. Drawings arrive through a multi-select file dialog or a
 * recursive folder scan, and are merged into the list view while skipping names already present.
 * Each start button checks that the list is not empty and that the target file does not exist. It
 * then disables the controls, replaces the shared App item lists with empty ones, and hands the
 * checked paths to a new DrawingImport. The import object is kept so Cancel can reach it, and
 * EnableGUI is public so the controls can be turned back on from elsewhere.
 */
using Autodesk.AutoCAD.ApplicationServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Forms;
using MessageBox = System.Windows.MessageBox;
using Application = System.Windows.Application;

namespace PelteNia
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Holds the most recent import so btnCancel_Click can cancel it; stays null until a start
        /// button gets past its checks.
        /// </summary>
        DrawingImport dwgimport { get; set; }

        public MainWindow()
        {
            InitializeComponent();
            // Stores this instance in a static field of App; the start handlers call DisableGUI
            // through that reference.
            App.mainWindow = this;
            // Default outputs sit in the application base directory, formed by appending the file
            // name directly to BaseDirectory.
            tbDrainage.Text = AppDomain.CurrentDomain.BaseDirectory + "Summary_of_Drainage_Structures.xlsx";
            tbAnalysis.Text = AppDomain.CurrentDomain.BaseDirectory + "Analysis.xlsx";
        }

        private void btnDrainage_Click(object sender, RoutedEventArgs e)
        {
            // Counts all items, not checked ones, so a list whose items are all unchecked passes
            // this check and an empty filesToRead reaches DrawingImport.
            if (lvDrawings.Items.Count == 0)
            {
                MessageBox.Show(this, "No drawing files selected.  Please add drawing files and try again.",
                    "No Drawings Selected", MessageBoxButton.OK, MessageBoxImage.Hand);
                return;
            }

            string spreadsheetPath = tbDrainage.Text;

            // Existing files are refused here rather than overwritten, which is why the save
            // dialogs turn their overwrite prompt off.
            if (File.Exists(spreadsheetPath))
            {
                MessageBox.Show(this, "File already exists.  Please choose another save location or delete the existing file.",
                    "File Already Exists", MessageBoxButton.OK, MessageBoxImage.Hand);
                return;
            }

            // Controls are disabled before the import starts so the list and paths cannot change
            // during the run.
            App.mainWindow.DisableGUI();
            // Fresh empty lists replace whatever an earlier run left in the shared App fields.
            App.structureItems = new List<StructureItem>();
            App.pipeItems = new List<PipeItem>();

            List<string> filesToRead = new List<string>();
            //Collect checked drawings
            foreach (ListViewFileItem item in lvDrawings.Items)
            {
                if (item.Checked)
                {
                    filesToRead.Add(item.Name);
                }
            }

            // Apart from the path, the third argument is the only difference from
            // btnAnalysis_Click, which passes 1 instead of 0.
            dwgimport = new DrawingImport(filesToRead, spreadsheetPath, 0);
            dwgimport.ImportFiles();
        }

        private void btnAddFiles_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.OpenFileDialog dlgOpenFile = new System.Windows.Forms.OpenFileDialog();
            dlgOpenFile.DefaultExt = ".dwg";
            dlgOpenFile.Filter = "Drawings (*.dwg)|*.dwg";
            dlgOpenFile.Multiselect = true;
            dlgOpenFile.ReadOnlyChecked = true;
            dlgOpenFile.Title = "Select Drawing Files";
            if (dlgOpenFile.ShowDialog() != System.Windows.Forms.DialogResult.OK) { return; }

            AddFiles(dlgOpenFile.FileNames); 
        }

        private void btnAddFolder_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.FolderBrowserDialog dlgOpenFolder = new System.Windows.Forms.FolderBrowserDialog();
            dlgOpenFolder.Description = "Select Drawing Folder";
            if (dlgOpenFolder.ShowDialog() != System.Windows.Forms.DialogResult.OK) { return; }

            // AllDirectories includes every subfolder, and GetFiles throws if any folder in the
            // tree cannot be read.
            string[] files = Directory.GetFiles(dlgOpenFolder.SelectedPath, "*.dwg", SearchOption.AllDirectories);
            AddFiles(files);
        }

        private void AddFiles(string[] fileNames)
        {
            foreach (string file in fileNames)
            {
                bool exists = false;
                // Matching is an exact, case-sensitive string compare, so the same file under
                // different casing is added twice; adding n files to m items takes up to n×m
                // comparisons.
                foreach (ListViewFileItem item in lvDrawings.Items)
                {
                    if (item.Name == file)
                    {
                        exists = true;
                    }
                }

                if (!exists)
                {
                    ListViewFileItem listViewItem = new ListViewFileItem();
                    listViewItem.Name = file;
                    // New items start checked, so they are included in the next import by default.
                    listViewItem.Checked = true;
                    lvDrawings.Items.Add(listViewItem);
                }
            }
        }

        private void btnRemoveFiles_Click(object sender, RoutedEventArgs e)
        {
            // Unchecked items are collected first and removed afterwards, because removing from
            // Items while enumerating it would break the loop.
            List<ListViewFileItem> filesToRemove = new List<ListViewFileItem>();
            foreach (ListViewFileItem item in lvDrawings.Items)
            {
                if (!item.Checked)
                {
                    filesToRemove.Add(item);
                }
            }

            foreach (ListViewFileItem item in filesToRemove)
            {
                lvDrawings.Items.Remove(item);
            }
        }


        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
            // Closing this window ends the whole application, whatever the application's shutdown
            // mode.
            Application.Current.Shutdown();
        }

        private void btnAnalysis_Click(object sender, RoutedEventArgs e)
        {
            if (lvDrawings.Items.Count == 0)
            {
                MessageBox.Show(this, "No drawing files selected.  Please add drawing files and try again.",
                    "No Drawings Selected", MessageBoxButton.OK, MessageBoxImage.Hand);
                return;
            }

            string spreadsheetPath = tbAnalysis.Text;

            if (File.Exists(spreadsheetPath))
            {
                MessageBox.Show(this, "File already exists.  Please choose another save location or delete the existing file.",
                    "File Already Exists", MessageBoxButton.OK, MessageBoxImage.Hand);
                return;
            }

            App.mainWindow.DisableGUI();
            App.structureItems = new List<StructureItem>();
            App.pipeItems = new List<PipeItem>();

            List<string> filesToRead = new List<string>();
            //Collect checked drawings
            foreach (ListViewFileItem item in lvDrawings.Items)
            {
                if (item.Checked)
                {
                    filesToRead.Add(item.Name);
                }
            }

            // Same flow as btnDrainage_Click, with the analysis path and 1 as the third argument.
            dwgimport = new DrawingImport(filesToRead, spreadsheetPath, 1);
            dwgimport.ImportFiles();
        }

        private void btnDrainageFile_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.SaveFileDialog dlgSaveFile = new System.Windows.Forms.SaveFileDialog();
            dlgSaveFile.FileName = "Summary_of_Drainage_Structures.xlsx";
            dlgSaveFile.DefaultExt = ".xlsx";
            dlgSaveFile.Filter = "Excel (.xlsx)|*.xlsx";
            // No overwrite prompt is shown; btnAnalysis_Click and btnDrainage_Click reject an
            // existing file when the run starts.
            dlgSaveFile.OverwritePrompt = false;
            if (dlgSaveFile.ShowDialog() != System.Windows.Forms.DialogResult.OK) { return; }

            tbDrainage.Text = dlgSaveFile.FileName;
        }

        private void btnAnalysisFile_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.SaveFileDialog dlgSaveFile = new System.Windows.Forms.SaveFileDialog();
            dlgSaveFile.FileName = "Analysis.xlsx";
            dlgSaveFile.DefaultExt = ".xlsx";
            dlgSaveFile.Filter = "Excel (.xlsx)|*.xlsx";
            dlgSaveFile.OverwritePrompt = false;
            if (dlgSaveFile.ShowDialog() != System.Windows.Forms.DialogResult.OK) { return; }

            tbAnalysis.Text = dlgSaveFile.FileName;
        }

        private void btnRemoveAllFiles_Click(object sender, RoutedEventArgs e)
        {
            lvDrawings.Items.Clear();
        }

        /// <summary>
        /// Re-enables exactly the eleven controls that DisableGUI turns off.
        /// </summary>
        public void EnableGUI()
        {
            lvDrawings.IsEnabled = true;
            btnAddFiles.IsEnabled = true;
            btnAddFolder.IsEnabled = true;
            btnRemoveFiles.IsEnabled = true;
            btnRemoveAllFiles.IsEnabled = true;
            tbDrainage.IsEnabled = true;
            btnDrainagetFile.IsEnabled = true;
            btnDrainage.IsEnabled = true;
            tbAnalysis.IsEnabled = true;
            btnAnalysisFile.IsEnabled = true;
            btnAnalysis.IsEnabled = true;
        }

        public void DisableGUI()
        {
            lvDrawings.IsEnabled = false;
            btnAddFiles.IsEnabled = false;
            btnAddFolder.IsEnabled = false;
            btnRemoveFiles.IsEnabled = false;
            btnRemoveAllFiles.IsEnabled = false;
            tbDrainage.IsEnabled = false;
            btnDrainagetFile.IsEnabled = false;
            btnDrainage.IsEnabled = false;
            tbAnalysis.IsEnabled = false;
            btnAnalysisFile.IsEnabled = false;
            btnAnalysis.IsEnabled = false;
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Null before the first successful start, so Cancel does nothing until then.
            if (dwgimport != null)
            {
                dwgimport.Cancel();
            }
        }

        /// <summary>
        /// Row model for lvDrawings: Name holds the full file path and Checked decides both
        /// inclusion in an import and removal by btnRemoveFiles_Click.
        /// </summary>
        public class ListViewFileItem
        {
            public string Name { get; set; }
            public bool Checked { get; set; }

            public ListViewFileItem()
            {

            }
        }
    }
}
