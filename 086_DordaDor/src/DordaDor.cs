/*
 * Copies cell descriptions from MicroStation cell libraries into the Comments of matching block
 * records in DWG files. Sync starts a BackgroundWorker. The worker attaches to or launches
 * MicroStation over COM, reads every .cel file into Cells (model name to description), ends the
 * process, and passes progress text through ReportProgress. When the worker completes, the UI
 * thread opens every .dwg under the block folder, writes matching descriptions into each block
 * record, and saves the file. The three paths are loaded from AppSettings when the form loads and
 * saved when it closes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Threading;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Microsoft.VisualBasic;
using MicroStationDGN;

namespace DordaDor
{
    public partial class DordaDor : Form
    {
        // Default paths set in case config file is empty or missing.
        const string USTATION_PATH = "C:\\Program Files\\Bentley\\OpenRoads Designer CE 10.12\\OpenRoadsDesigner\\OpenRoadsDesigner.exe";
        /// <summary>
        /// DordaDor_Load uses these only when the matching saved setting is null.
        /// </summary>
        const string CELL_DIRECTORY_PATH = "C:\\PELTELINConnect10.12\\Organization-Civil\\PELTELIN\\Cell";
        const string BLOCK_DIRECTORY_PATH = "C:\\PELTELIN2024.C3D\\DATA\\BLOCKS";

        // Microstation connection objects
        ApplicationObjectConnector microstationApplicationObjectConnector;
        /// <summary>
        /// InitializeMicrostationProcess fills both connection fields and
        /// backgroundWorker1_RunWorkerCompleted clears them. ProcessCellFile calls through
        /// microstationApplication.
        /// </summary>
        MicroStationDGN.Application microstationApplication;

        // Cell library and block library dictionaries that have key = block/cell name and value = block/cell description.
        Dictionary<string, string> Cells;
        /// <summary>
        /// GetCellsFromMicroStation rebuilds Cells on each sync, and UpdateBlock reads it to match
        /// block names.
        /// </summary>
        Dictionary<string, string> Blocks;

        /// <summary>
        /// Set from the sender at the start of backgroundWorkerSync_DoWork. ReportCells and
        /// ProcessCellFile report through it, so they can run only inside that handler.
        /// </summary>
        BackgroundWorker worker;

        // AutoCAD database access objects.
        Document doc;
        /// <summary>
        /// Captured once in the constructor. Error messages from the catch blocks go to this
        /// document's command line, even if another drawing becomes active later.
        /// </summary>
        Editor ed;

        AppSettings settings;

        public DordaDor()
        {
            InitializeComponent();
            // Needs an open drawing: if MdiActiveDocument is null, reading doc.Editor throws and
            // the form is not created.
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            ed = doc.Editor;
        }

        #region Control Events

        private void DordaDor_Load(object sender, EventArgs e)
        {
            settings = new AppSettings();
            // A missing or unreadable config leaves all three properties null, and the lines below
            // replace null with the constants. Only null falls back, so a saved empty string stays
            // empty.
            settings.LoadSettings();

            ResourceManager buttonControls = new ResourceManager("ResourcesManager", Assembly.GetExecutingAssembly());
            this.textBoxMicroStationPath.Text = this.settings.MicroStationExecutablePath != null ? this.settings.MicroStationExecutablePath : USTATION_PATH;
            this.textBoxCellLibrariesPath.Text = this.settings.CellDirectoryPath != null ? this.settings.CellDirectoryPath : CELL_DIRECTORY_PATH;
            this.textBoxBlockLibrariesPath.Text = this.settings.BlockDirectoryPath != null ? this.settings.BlockDirectoryPath : BLOCK_DIRECTORY_PATH;
        }

        private void DordaDor_FormClosing(object sender, FormClosingEventArgs e)
        {
            settings.MicroStationExecutablePath = textBoxMicroStationPath.Text;
            settings.CellDirectoryPath = textBoxCellLibrariesPath.Text;
            settings.BlockDirectoryPath = textBoxBlockLibrariesPath.Text;
            // The bool result is not checked, so a failed save goes unreported.
            settings.SaveSettings();
        }

        /// <summary>
        /// One Click handler serves all three browse buttons and picks a branch by a substring of
        /// the button's Name, so renaming a button in the designer changes which branch runs. The
        /// executable gets a file picker and the library folders get a folder picker. Cancelling
        /// leaves the text box as it was.
        /// </summary>
        private void browsePath_Click(object sender, EventArgs e)
        {
            Button bt = (Button)sender;
            OpenFileDialog oFileDialog = new OpenFileDialog();
            FolderBrowserDialog oFolderDialog = new FolderBrowserDialog();

            if (bt.Name.Contains("MicroStation"))
            {
                if (oFileDialog.ShowDialog() == DialogResult.OK)
                {
                    textBoxMicroStationPath.Text = oFileDialog.FileName;
                }
            }
            else if (bt.Name.Contains("Cell"))
            {
                if (oFolderDialog.ShowDialog() == DialogResult.OK)
                {
                    textBoxCellLibrariesPath.Text = oFolderDialog.SelectedPath;
                }
            }
            else if (bt.Name.Contains("Block"))
            {
                if (oFolderDialog.ShowDialog() == DialogResult.OK)
                {
                    textBoxBlockLibrariesPath.Text = oFolderDialog.SelectedPath;
                }
            }
        }

        private void buttonSync_Click(object sender, EventArgs e)
        {
            // This guard and the disabled button keep a second run from starting while the worker
            // is busy. backgroundWorker1_RunWorkerCompleted enables both controls again.
            if (backgroundWorkerSync.IsBusy == true)
                return;

            backgroundWorkerSync.RunWorkerAsync();
            buttonSync.Enabled = false;
            textboxInfo.Enabled = false;
        }

        #endregion

        #region Utilities

        /// <summary>
        /// Must run on the UI thread. Focus followed by ScrollToCaret keeps the newest line in
        /// view. Refresh repaints at once, which matters while GetBlocksFromCivil3D holds the UI
        /// thread between files.
        /// </summary>
        private void UpdateInfo(string text)
        {
            textboxInfo.Focus();
            textboxInfo.AppendText(text);
            textboxInfo.ScrollToCaret();
            textboxInfo.Refresh();
        }

        /// <summary>
        /// Reports total number of cells in dictionary. Also sends message to UI.
        /// </summary>
        private void ReportCells()
        {
            // Sent through the worker because this runs on the background thread. The progress
            // handler ignores the 0 and shows only the text.
            string text = $"\n\nTOTAL CELLS FOUND: {Cells.Count.ToString()}\n\n";
            worker.ReportProgress(0, text);
        }

        #endregion

        #region File Reader Methods

        /// <summary>
        /// Method uses Microstation interface to import data from Microstation cell libraries that are stored in .cel format.
        /// </summary>
        private void GetCellsFromMicroStation()
        {
            // A new dictionary each sync, so names from an earlier run are not kept. An exception
            // from any file ends the loop, keeps the cells read so far, and sends the error to the
            // command line.
            Cells = new Dictionary<string, string>();
            try
            {
                // Subfolders are searched too. If the path in the text box does not exist,
                // GetFiles throws and no cells are read.
                foreach (string cellFile in Directory.GetFiles(textBoxCellLibrariesPath.Text, "*.cel", SearchOption.AllDirectories))
                {
                    ProcessCellFile(cellFile);
                }
            }
            catch (System.Exception e)
            {
                ed.WriteMessage("\n!!!!!\n ERROR: Getting Cel Files \n\t-" + e.Message + "\n!!!!!\n");
            }
        }

        /// <summary>
        /// Method reads blocks directly from the block files in the directory specified by the user.
        /// </summary>
        private void GetBlocksFromCivil3D()
        {
            // Reading
            Blocks = new Dictionary<string, string>();
            try
            {
                // Each drawing is opened, updated and saved in turn on the UI thread. An exception
                // stops the remaining files, but drawings already saved keep their changes.
                foreach (string blockFile in Directory.GetFiles(textBoxBlockLibrariesPath.Text, "*.dwg", SearchOption.AllDirectories))
                {
                    ProcessBlockFile(blockFile);
                }

                UpdateInfo(string.Format("\n\nDONE!\n\n"));
            }
            catch (System.Exception e)
            {
                ed.WriteMessage("\n!!!!!\n ERROR: Getting Block Files \n\t-" + e.Message + "\n!!!!!\n");
            }
        }

        #endregion

        #region Microstation Cell File Editors
        private void ProcessCellFile(string file)
        {
            // Each model in a cell library counts as one cell, with its name as the key and its
            // description as the value. The first model found with a name wins. A later model with
            // the same name is reported as a duplicate and skipped, and which one comes first
            // follows the GetFiles order.
            MicroStationDGN.DesignFile oCell = microstationApplication.OpenDesignFileForProgram(file, false);
            string name = oCell.Name;
            worker.ReportProgress(0, "\nOpening: " + name);
            foreach (MicroStationDGN.ModelReference model in oCell.Models)
            {
                if (Cells.ContainsKey(model.Name))
                {
                    worker.ReportProgress(0, "\n\t**Duplicate** " + model.Name);
                    continue;
                }
                Cells.Add(model.Name, model.Description);
                worker.ReportProgress(0, "\n\tAdding... " + model.Name);
            }
            // If the loop throws, this Close is skipped and the exception reaches the catch in
            // GetCellsFromMicroStation.
            oCell.Close();
            worker.ReportProgress(0, "\nClosing: " + name);
        }
        #endregion

        #region Civil 3D DWG Files
        /// <summary>
        /// Method iterates through block records in the DWG file.
        /// </summary>
        /// <param name="file">Block file path.</param>
        private void ProcessBlockFile(string file)
        {
            FileInfo info = new FileInfo(file);

            // Database(false, true) creates an empty database tied to no open document, so the
            // drawing is edited without being shown in the editor.
            using (Database db = new Database(false, true))
            {
                db.ReadDwgFile(file, FileOpenMode.OpenForReadAndWriteNoShare, false, null);
                // CloseInput(true) reads the whole drawing into memory and releases the input
                // file, which lets SaveAs later write over the same path.
                db.CloseInput(true);
                UpdateInfo("\nOpening: " + info.Name);

                using (Transaction t = db.TransactionManager.StartTransaction())
                {
                    // If the table cannot be cast to BlockTable, the method returns inside both
                    // using blocks. The transaction is then disposed without a commit and the file
                    // is not saved.
                    BlockTable blockTable = t.GetObject(db.BlockTableId, OpenMode.ForWrite) as BlockTable;
                    if (blockTable == null)
                    {
                        return;
                    }

                    // Every record in the table goes to UpdateBlock, including layout records such
                    // as *Model_Space. These show as "No Match Found" unless a cell has the same
                    // name.
                    foreach (ObjectId btrId in blockTable)
                    {
                        BlockTableRecord btr = t.GetObject(btrId, OpenMode.ForRead) as BlockTableRecord;
                        if (btr != null)
                        {
                            using (btr)
                            {
                                UpdateBlock(db, btr);
                            }
                        }
                    }
                    t.Commit();
                }
                // The drawing is written back to its own path in the current DWG format after
                // every pass, whether or not any Comments changed.
                db.SaveAs(file, DwgVersion.Current);
            }
            UpdateInfo("\nClosing: " + info.Name);
        }

        /// <summary>
        /// Method finds a matching workspace title in the dictionary and compares it to the one within the block record.
        /// The matching workspace title will be updated as needed to keep blocks in sync with cells.
        /// </summary>
        /// <param name="btr">Block record within the DWG file.</param>
        private void UpdateBlock(Database db, BlockTableRecord btr)
        {
            // A transaction nested in the one opened in ProcessBlockFile. Its Commit keeps the
            // Comments change inside the outer transaction, and the outer Commit makes it final.
            using (Transaction t = db.TransactionManager.StartTransaction())
            {
                // Matching is by exact, case-sensitive name. Example: a cell "MH1" described as
                // "Manhole" and a block "MH1" with empty Comments gives New and sets "Manhole".
                // With Comments "Old" it gives Updated, and with "Manhole" nothing is written.
                if (Cells.ContainsKey(btr.Name))
                {
                    string description = Cells[btr.Name];

                    if (btr.Comments == description)
                    {
                        // No Change - Bypass DWG Saving
                        UpdateInfo($"\n\t{btr.Name} - No Change");
                    }
                    else if (string.IsNullOrEmpty(btr.Comments))
                    {
                        // New Cell
                        UpdateInfo($"\n\t{btr.Name} - New");
                        // ProcessBlockFile opened the record ForRead, so it must be upgraded
                        // before Comments can be written.
                        btr.UpgradeOpen();
                        btr.Comments = description;
                    }
                    else
                    {
                        // Updated Description
                        UpdateInfo($"\n\t{btr.Name} - Updated");
                        btr.UpgradeOpen();
                        btr.Comments = description;
                    }
                }
                else
                {
                    // Cell Not Found!!!
                    UpdateInfo($"\n\t{btr.Name} - No Match Found");
                }
                t.Commit();
            }
        }
        #endregion

        #region Microstation Process
        /// <summary>
        /// Method attempts to interact with a previously opened Microstation application that should be suspended or ignored.
        /// </summary>
        private void InitializeMicrostationProcess()
        {
            try
            {
                this.worker.ReportProgress(0, "Initializing Microstation...");
                // How to connect depends on the count of processes with this name: one attaches to
                // the running instance, none launches the executable from the text box. On the
                // early return the connection fields stay null, so the cell read that follows ends
                // in its catch.
                Process[] runningProcesses = Process.GetProcessesByName("ustation");
                if (runningProcesses.Length > 1)
                {
                    // There are too many Ustation runnings, so we can't be sure which process to connect to.
                    return;
                }
                else if (runningProcesses.Length == 1)
                {
                    // Attempt to reconnect to Microstation because it is still open/running.
                    microstationApplicationObjectConnector = (ApplicationObjectConnector)Interaction.GetObject(null, "MicroStationDGN.ApplicationObjectConnector");
                    // GetObject with a null path returns the running COM object registered under
                    // that class name.
                    microstationApplication = microstationApplicationObjectConnector.Application;
                }
                else if (runningProcesses.Length == 0)
                {
                    // Open a new MicroStation
                    Interaction.Shell("\"" + textBoxMicroStationPath.Text + " \"", AppWinStyle.MinimizedFocus);
                    // Waits a fixed five seconds for the launched program to register its COM
                    // object. If it is not ready by then, GetObject throws and the catch reports
                    // the error.
                    Thread.Sleep(5000);
                    microstationApplicationObjectConnector = (ApplicationObjectConnector)Interaction.GetObject(null, "MicroStationDGN.ApplicationObjectConnector");
                    microstationApplication = microstationApplicationObjectConnector.Application;
                }
            }
            catch (System.Exception e)
            {
                ed.WriteMessage("\n!!!!!\n ERROR: Initializing Microstation \n\t-" + e.Message + "\n!!!!!\n");
            }
        }

        /// <summary>
        /// Method is a little rough and should be used only as needed to gracefully exit Microstation.
        /// </summary>
        private void KillMicrostation()
        {
            try
            {
                // Process names are given without the .exe extension. Kill ends each matching
                // process at once, without letting it close its files.
                Process[] runningProcesses = Process.GetProcessesByName("OpenRoads Designer CE - 2022 Release 2");
                if (runningProcesses.Length >= 1)
                {
                    foreach (var process in runningProcesses)
                    {
                        process.Kill();
                    }
                }
            }
            catch (System.Exception e)
            {
                ed.WriteMessage("\n!!!!!\n ERROR: Exiting Microstation, You may need to manually exit Microstation. \n\t-" + e.Message + "\n!!!!!\n");
            }
        }
        #endregion

        #region Background Worker
        private void backgroundWorkerSync_DoWork(object sender, DoWorkEventArgs e)
        {
            // The worker field is set before any helper runs, because ReportCells and
            // ProcessCellFile report through it.
            using (var bgWorker = this.worker = sender as BackgroundWorker)
            {
                // Order matters: the connection must exist before cells are read, and Cells must
                // be filled before the completion handler updates the blocks.
                this.InitializeMicrostationProcess();
                this.GetCellsFromMicroStation();
                this.ReportCells();
                this.KillMicrostation();
                this.worker.ReportProgress(100, "\n\nDONE!\n\n");
            }
        }

        private void backgroundWorkerSync_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Runs on the UI thread, which is why worker-thread messages can safely reach the info
            // box here.
            this.UpdateInfo(e.UserState as string);
        }

        private void backgroundWorker1_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Runs on the UI thread after DoWork has finished, so it sees the full Cells
            // dictionary. The form stays unresponsive until every drawing is saved.
            GetBlocksFromCivil3D();
            buttonSync.Enabled = true;
            textboxInfo.Enabled = true;
            // Dropping these references makes the next Sync connect again through
            // InitializeMicrostationProcess.
            microstationApplicationObjectConnector = null;
            microstationApplication = null;
        }
        #endregion
    }
}
