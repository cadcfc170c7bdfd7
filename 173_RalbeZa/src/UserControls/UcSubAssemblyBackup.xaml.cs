/*
 * Provides the palette's interface: the user picks a project folder, searches it for
 * subassemblies, then packages the assemblies and catalog files found into a zip in a backup
 * folder. The search handler lists the drawings below the project folder and shows a progress
 * window on a separate thread. It then has Commands fill subassemblyList, subassemblyDictionary
 * and LoadSubassemblyData from each drawing and binds the dictionary to the grid. A search that
 * finds records enables the packaging controls and copies the project path into the backup box.
 * The package handler copies the files named in LoadSubassemblyData into a staging folder, zips
 * that folder's files into the backup folder, and then deletes the staging folder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ApplicationServices;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Civil = Autodesk.Civil;
using System.Xml.Serialization;
using System.IO.Compression;
using static RalbeZa.Commands;
using System.Threading;
using Microsoft.Win32;
using static RalbeZa.UserControls.UcSubAssemblyBackup;
using System.Windows;
using System.ComponentModel;
using System.IO.Packaging;
using System.Windows.Media;
using RalbeZa.Properties;
using Autodesk.AutoCAD.Colors;

namespace RalbeZa.UserControls
{
    /// <summary>
    /// Logic for UcSubAssemblyBackup.xaml
    /// </summary>
    public partial class UcSubAssemblyBackup : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Appended to the progress window's text when the window opens.
        /// </summary>
        public string currentFile;
        /// <summary>
        /// Seen-set for subassembly names and help-file paths. It lasts as long as the control, and
        /// starting a new search does not clear it.
        /// </summary>
        public List<string> subassemblyList = new List<string>();
        /// <summary>
        /// Maps each name to its assembly path. The grid binds to it, and its count appears in the
        /// total label.
        /// </summary>
        public Dictionary<string, string> subassemblyDictionary = new Dictionary<string, string>();
        /// <summary>
        /// Flat list of single-purpose records (assembly, help file or catalog) that the packager
        /// walks. It is cleared only when a search starts while the project and backup boxes
        /// differ.
        /// </summary>
        public List<SubassemblyObjectList> LoadSubassemblyData = new List<SubassemblyObjectList>();
        
        public UcSubAssemblyBackup()
        {
            InitializeComponent();
            // Applying the theme at construction makes the first display match AutoCAD's current
            // theme.
            CheckTheme();
        }

        private void btnProjectLocation_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.FolderBrowserDialog fbd = new System.Windows.Forms.FolderBrowserDialog();
            fbd.Description = "Select the project directory";
            fbd.RootFolder = Environment.SpecialFolder.MyComputer;

            System.Windows.Forms.DialogResult result = fbd.ShowDialog();
            if (result == System.Windows.Forms.DialogResult.OK)
            {
                string selectedFolder = fbd.SelectedPath;
                // Contains is case-sensitive. C:\Jobs\P1\Roadway\Design is accepted, while
                // C:\Jobs\P1\roadway shows the warning and leaves the box unchanged.
                if (selectedFolder != string.Empty && selectedFolder.Contains("Roadway"))
                {
                    TextBoxProjectLocation.Text = selectedFolder;
                    TextBoxProjectLocation.ToolTip = selectedFolder;
                    Commands.Ed.WriteMessage("Project folder path selected: " + selectedFolder);
                }
                else
                {
                    System.Windows.MessageBox.Show("Select the Roadway folder within the Project.", "PELTELIN Subassembly Packer", MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
        }

        private void btnBackupLocation_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.FolderBrowserDialog fbd = new System.Windows.Forms.FolderBrowserDialog();
            fbd.Description = "Select the backup path";

            System.Windows.Forms.DialogResult result = fbd.ShowDialog();
            if (result == System.Windows.Forms.DialogResult.OK)
            {
                string selectedFolder = fbd.SelectedPath;
                // Unlike the project picker, this accepts any folder. The editor message is
                // written whenever OK is pressed.
                if (selectedFolder != string.Empty)
                {
                    TextBoxBackupLocation.Text = selectedFolder;
                    TextBoxBackupLocation.ToolTip = selectedFolder;
                }
                Commands.Ed.WriteMessage("Backup path selected.");

            }
        }

        private void btnFindSubassemblies_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // When the two boxes differ, the results and the packaging controls are reset
                // before the search. When they are equal, as they are after EnableControls copies
                // the project path, the earlier records stay and the new scan appends to them.
                if(TextBoxProjectLocation.Text != TextBoxBackupLocation.Text)
                {
                    LoadSubassemblyData.Clear();
                    TextBoxBackupLocation.Clear();
                    TextBoxBackupLocation.IsEnabled = false;
                    btnPackge.IsEnabled = false;
                    // An empty string is an empty sequence of characters, so the grid shows no
                    // rows.
                    dataGridSubList.ItemsSource = "";
                    lblTotalAmt.Visibility = Visibility.Collapsed;

                }
                if (!string.IsNullOrEmpty(TextBoxProjectLocation.Text))
                {
                    // The drawings are then scanned one by one on this UI thread, which stays busy
                    // until the last one is done.
                    List<FileInfo> foundFiles = Commands.FindAllDrawingsInProject(TextBoxProjectLocation.Text);
                    // The progress window runs its own modal loop on a separate thread, so it can
                    // animate while this thread is scanning.
                    Thread t = new Thread(new ThreadStart(LoadProgressBar));
                    t.Start();
                    foreach (FileInfo file in foundFiles)
                    {
                        Commands.LookForSubAssembliesInFileNonGraphically(file);
                    }
                    t.Abort();

                    // Success is judged by the record count, but the label counts dictionary
                    // entries. For example, two drawings that use the same single subassembly give
                    // three records (assembly, help file, one catalog) but only one entry, so the
                    // label reads "1 item(s) found."
                    if (LoadSubassemblyData.Count > 0)
                    {
                        // The grid binds to the dictionary, so each row is a key/value pair of
                        // name and assembly path.
                        dataGridSubList.ItemsSource = subassemblyDictionary;

                        lblTotalAmt.Visibility = Visibility.Visible;
                        lblTotalAmt.Content = subassemblyDictionary.Count.ToString() + " item(s) found.";
                        EnableControls();
                        Commands.Ed.WriteMessage("Subassembly search completed.");
                        System.Windows.MessageBox.Show("Subassembly search completed.", "PELTELIN Subassembly Packer", MessageBoxButton.OK, MessageBoxImage.Information);
                    }
                    else
                    {
                        Commands.Ed.WriteMessage("No Subassembly found.");
                        System.Windows.MessageBox.Show("No Subassembly found.", "PELTELIN Subassembly Packer", MessageBoxButton.OK, MessageBoxImage.Information);
                    }
                }
                else
                {
                    System.Windows.MessageBox.Show("Project location must be selected.", "PELTELIN Subassembly Packer", MessageBoxButton.OK, MessageBoxImage.Warning);
                }
                
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message.ToString());
            }
        }

        private void btnPackge_Click(object sender, RoutedEventArgs e)
        {
            // The dialog only supplies default values and is never shown. The staging folder is
            // therefore always <backup>\Subassembly Backup, and the zip is always
            // <backup>\Subassembly Backup.zip.
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.FileName = "Subassembly Backup";
            saveFileDialog.InitialDirectory = TextBoxBackupLocation.Text;
            saveFileDialog.OverwritePrompt = true;

            string SelectedPath = System.IO.Path.Combine(saveFileDialog.InitialDirectory, saveFileDialog.FileName);
            string ZIPFileName = saveFileDialog.FileName + ".zip";
            if (!string.IsNullOrEmpty(TextBoxBackupLocation.Text))
            {
                // Create a "Subassembly Backup" folder, put everything in it, then compress it
                try
                {
                    // Staging folder; its files are zipped afterwards and the folder is then
                    // removed.
                    if (!Directory.Exists(SelectedPath))
                        Directory.CreateDirectory(SelectedPath);

                    SubassemblyObjectList[] myData = LoadSubassemblyData.Distinct().ToArray();

                    string[] dllList = myData.ToString().Split(',');
                    foreach (SubassemblyObjectList data in myData)
                    {
                        // Only records that hold an assembly path enter this branch. Help-file
                        // records are not copied.
                        if (string.IsNullOrEmpty(data.DLL) == false)
                        {
                            try
                            {
                                // Only assemblies whose path contains "PELTELINSubassemblies" are
                                // staged; all others are listed but not packaged.
                                if (data.DLL.Contains("PELTELINSubassemblies"))
                                {
                                    string filenameonly = System.IO.Path.GetFileName(data.DLL);
                                    // The source is the assembly path recorded for the item,
                                    // e.g. ...\enu\PELTELINSubassemblies\X.dll.
                                    string PELTELINSubassemblyFile = data.DLL;
                                    System.IO.FileInfo dllFile = new System.IO.FileInfo(PELTELINSubassemblyFile);
                                    // A file already staged under the same name is not copied
                                    // again, so when several assemblies share a file name, the
                                    // first one wins.
                                    if (new FileInfo(SelectedPath + "\\" + dllFile.Name).Exists == false) dllFile.CopyTo(SelectedPath + "\\" + dllFile.Name, true);
                                }
                            }
                            catch (Autodesk.AutoCAD.Runtime.Exception)
                            {
                            }
                            catch (System.Exception)
                            {
                            }
                        }
                        // A catalog is copied only if the file exists. Several drawings often
                        // yield the same catalog path, and the check on the staged copy keeps just
                        // one.
                        if (string.IsNullOrEmpty(data.AtcFile) == false)
                        {
                            if (File.Exists(data.AtcFile))
                            {
                                System.IO.FileInfo atcFile = new System.IO.FileInfo(data.AtcFile);
                                if (new FileInfo(SelectedPath + "\\" + atcFile.Name).Exists == false) atcFile.CopyTo(SelectedPath + "\\" + atcFile.Name, true);
                            }
                        }

                    }

                    // The staging folder is deleted only after Compress returns, leaving the zip
                    // beside the location the folder had.
                    Compress(SelectedPath, ZIPFileName);
                    DeleteSubassemblyBackupFolderAlt(SelectedPath);
                }
                catch (Autodesk.AutoCAD.Runtime.Exception ex)
                {
                    System.Windows.MessageBox.Show("Error Packaging file(s)" + ex.InnerException.ToString(), "Error Packaging file(s)", MessageBoxButton.OK);
                }
                catch (System.Exception ex)
                {
                    System.Windows.MessageBox.Show("Error Packaging file(s)" + ex.Message, "Error Packaging file(s)", MessageBoxButton.OK);
                }
            }
            else
            {
                System.Windows.MessageBox.Show("Folder location must be selected to create Package.", "PELTELIN Subassembly Packer", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
            
        }

        private void btnDWGFile_Click(object sender, RoutedEventArgs e)
        {
            // Despite its name, this is an open dialog that allows several drawings to be chosen.
            OpenFileDialog saveFileDialog = new OpenFileDialog();
            saveFileDialog.Multiselect = true;
            saveFileDialog.Filter = ".DWG files |*.dwg";
            bool? value = saveFileDialog.ShowDialog();
            {
                if (value == true)
                {
                    string[] filenames = saveFileDialog.FileNames;
                    // The chosen paths are joined by a comma and a line break and placed in the
                    // project box.
                    TextBoxProjectLocation.Text = String.Join(",\n", filenames);
                }
            }

        }

        private void btnShowResults_Click(object sender, RoutedEventArgs e)
        {
        }

        private void btnConvertToPKT_Click(object sender, RoutedEventArgs e)
        {
            // Despite its name, this is an open dialog. Its default name points at the zip that
            // the package handler writes.
            OpenFileDialog saveFileDialog = new OpenFileDialog();
            saveFileDialog.FileName = "Subassembly Backup.zip";
            saveFileDialog.Multiselect = true;
            bool? value = saveFileDialog.ShowDialog();
            {
                if (value == true)
                {
                    // Renames the chosen file to the same name with a .pkt extension. When several
                    // files are selected, FileName is the first one. File.Move throws if a file
                    // with the target name already exists.
                    System.IO.File.Move(saveFileDialog.FileName, System.IO.Path.ChangeExtension(saveFileDialog.FileName, ".pkt")); 
                }
            }

        }

        #region Manipualte packages, folder and arrays
        /// <summary>
        /// Compress the files of the given folder into the zip file
        /// </summary>
        /// <param name="pathString"></param>
        /// <param name="ZipFileName"></param>
        private void Compress(string pathString, string ZipFileName)
        {
            try
            {
                // An existing zip with this name is deleted first, because Update mode would
                // otherwise open it and add the new entries alongside the old ones.
                if (File.Exists(TextBoxBackupLocation.Text + "\\" + ZipFileName)) // If file found, delete it    
                {
                    File.Delete(TextBoxBackupLocation.Text + "\\" + ZipFileName);
                }
                // Only files directly inside the staging folder are included; subfolders are not
                // walked.
                string[] filePaths = Directory.GetFiles(pathString);
                String[] dllList = filePaths.ToString().Split(',');

                using (ZipArchive archive = System.IO.Compression.ZipFile.Open(TextBoxBackupLocation.Text + "\\" + ZipFileName, ZipArchiveMode.Update))
                {

                    foreach (string file in filePaths)
                    {
                        // Each entry is named by its file name alone, so the zip has a flat
                        // layout.
                        archive.CreateEntryFromFile(file, System.IO.Path.GetFileName(file), CompressionLevel.Optimal);
                    }
                }
                // The success message is shown from here, before the caller deletes the staging
                // folder.
                System.Windows.MessageBox.Show("Packaging successfully completed!", "PELTELIN Subassembly Packer", MessageBoxButton.OK, MessageBoxImage.Information);
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
            }

        }
        /// <summary>
        /// Delete the subassembly backup folder from the working directory
        /// </summary>
        /// <param name="pathString"></param>
        private static void DeletSubassemblyBackupFolder(string pathString)
        {
            // Clears the attributes on the folder itself, then deletes it and all of its contents
            // in one recursive call.
            if (System.IO.Directory.Exists(pathString))
            {
                File.SetAttributes(pathString, FileAttributes.Normal);
                try
                {
                    System.IO.Directory.Delete(pathString, true);
                }
                catch (Autodesk.AutoCAD.Runtime.Exception ex)
                {
                    System.Windows.MessageBox.Show("A problem occurred deleting directory", "PELTELIN Subassembly Packer", MessageBoxButton.OK, MessageBoxImage.Error);
                }
            }
        }
        /// <summary>
        /// Alternate method to delete the subassembly backup folder from the working directory
        /// </summary>
        /// <param name="pathString"></param>
        private static void DeleteSubassemblyBackupFolderAlt(string pathString)
        {
            // Deletes depth-first. Files are made writable and removed, each subfolder is emptied
            // by recursion, and finally the folder, now empty, is removed with a non-recursive
            // delete.
            try
            {
                File.SetAttributes(pathString, FileAttributes.Normal);
                string[] files = Directory.GetFiles(pathString);
                string[] dirs = Directory.GetDirectories(pathString);

                foreach (string file in files)
                {
                    // Resetting the attributes clears read-only, which would otherwise make
                    // File.Delete fail.
                    File.SetAttributes(file, FileAttributes.Normal);
                    File.Delete(file);
                }

                foreach (string dir in dirs)
                {
                    DeleteSubassemblyBackupFolderAlt(dir);
                }

                Directory.Delete(pathString, false);
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                System.Windows.MessageBox.Show("A problem occurred deleting the directory 'Subassembly Backup' ", "PELTELIN Subassembly Packer", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        #endregion

        public static string CleanPath(string validPath)
        {

            return "";
        }

        /// <summary>
        /// Enable controls for packaging and screening Subassemblies
        /// </summary>
        private void EnableControls()
        {

            // Copying the project path into the backup box makes the two boxes equal. As a result,
            // the next search keeps the current results, and the backup location defaults to the
            // project folder.
            TextBoxBackupLocation.IsEnabled = true;
            TextBoxBackupLocation.Text = TextBoxProjectLocation.Text;
            TextBoxBackupLocation.ToolTip = TextBoxBackupLocation.Text;
            btnBackupLocation.IsEnabled = true;

            btnPackge.IsEnabled = true;
        }

        /// <summary>
        /// Runs on the thread started by the search. ShowDialog blocks that thread until the window
        /// closes or the thread ends.
        /// </summary>
        public void LoadProgressBar()
        {
            frmProgressBar pBar = new frmProgressBar();
            pBar.Text = "Searching ... " + currentFile;
            pBar.ShowDialog();
        }

      

        public void CheckTheme()
        {
            string Theme;
            string theme = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("COLORTHEME").ToString();
            // A COLORTHEME value of 0 selects the dark grey background; any other value selects
            // the light grey one.
            if (theme == "0")
            {
                Theme = "#5C5C5C";
            }
            else
            {
                Theme = "#F0F0F0";
            }
            var brushConvert = new System.Windows.Media.BrushConverter();
            var brush = (System.Windows.Media.Brush)brushConvert.ConvertFromString(Theme);
            // Freezing makes the brush read-only, so WPF can share it without tracking changes.
            if (brush?.CanFreeze == true) brush.Freeze();
            Background = brush;
        }

        


    }
}
