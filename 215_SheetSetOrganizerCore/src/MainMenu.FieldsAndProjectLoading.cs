/*
 * Holds the main window's controls and project state, sets up the sheet grid when the window
 * loads, and opens a project folder. On load it reads install settings from the registry and the
 * environment, restores the MRU list, shows only the grid columns saved in the user's registry,
 * and fills the component and county drop-downs. It then leaves only the open and exit controls
 * enabled. OpenProject and OpenRecentProject call CloseProject when a project is already open, set
 * projectRoot, and then call LoadProject. LoadProject checks the folder and its .dst files before
 * it fills masterProjectData, the list view, the tree and masterSheetDataList, which the rest of
 * the form reads.
 */
using PELTELIN.CADD.Common;
using Microsoft.Win32;
using PELTELIN.CADD.Civil3D.Core;
using System;
using CountyData = PELTELIN.CADD.Common.Core.CountyData;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using static PELTELIN.CADD.Civil3D.Core.ECSO_ProjectData;

namespace SheetSetOrganizerCore
{
    public partial class MainMenu : Form
    {
        private MenuStrip menuStrip1;
        private ToolStripMenuItem fileToolStripMenuItem;
        private ToolStripMenuItem openToolStripMenuItem;
        private ToolStripMenuItem projectToolStripMenuItem;
        private ToolStripMenuItem closeToolStripMenuItem;
        private ToolStripMenuItem exitToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItem recentProjectsToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator4;
        private FolderBrowserDialog folderBrowserDialog1;
        private OpenFileDialog openFileDialog1;
        private ToolStripSeparator toolStripSeparator6;
        private TabControl tabControlLayout;
        private ToolTip treeViewNodeToolTip;
        private BackgroundWorker MainMenubgrdWorker;
        private ToolStripSeparator toolStripSeparator2;
        private ImageList imageListComponents;
        private TabPage tabSheetOrganizer;
        internal Label lblSheetsSelectedTotal;
        private Button btnInvertSheetSelection;
        private Button btnDeselectAllSheets;
        private Button btnSelectAllSheets;
        private TextBox txtNewCellValue;
        private ListView listViewDSTFiles;
        private ColumnHeader FileName;
        private ColumnHeader FilePath;
        private ColumnHeader Description;
        internal Label lblSheetDisplayedTotal;
        private TreeView treeViewComponents;
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem editToolStripMenuItem;
        private ToolStripMenuItem editSelectedSheetsToolStripMenuItem;
        private ToolStripMenuItem editSelectedCellsToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripSeparator toolStripSeparator7;
        private ToolStripMenuItem reOrderSheetsToolStripMenuItem;
        private ToolStripMenuItem moveUpToolStripMenuItem;
        private ToolStripMenuItem moveDownToolStripMenuItem;
        private ToolStripMenuItem cutSheetsToolStripMenuItem;
        private ToolStripMenuItem insertCutSheetsToolStripMenuItem;
        private StatusStrip projectStatusStrip;
        private ToolStripStatusLabel projectToolStripStatusLabel;
        private ToolStripStatusLabel toolStripStatusLabel1;
        public Button btnSaveChanges;
        public ToolStripMenuItem saveChangesToolStripMenuItem;
        internal Label lblCurrentRevision;
        private Button btnExit;
        private Button btnInvertSheetSetSelection;
        private Button btnDeselectAllSheetSets;
        private Button btnSelectAllSheetSets;
        private GroupBox groupBoxSheets;
        private GroupBox groupBoxSubsets;
        private GroupBox groupBoxSheetSets;
        private SplitContainer splitContainer1;
        private SplitContainer splitContainer2;
        private ToolStripMenuItem reNumberSheetsToolStripMenuItem;
        private ImageList toolBarImageList;
        private ToolStripMenuItem editToolStripMenuItem1;
        public Button btnCreateProjectPdf;
        private ToolStripMenuItem editSheetsToolStripMenuItem;
        private ToolStripMenuItem reOrderSheetsToolStripMenuItem1;
        private ToolStripMenuItem reNumberSheetsToolStripMenuItem1;
        private ToolStripMenuItem selectedSheetsToolStripMenuItem;
        private ToolStripMenuItem selectedCellsToolStripMenuItem;
        private ToolStripMenuItem moveUpToolStripMenuItem1;
        private ToolStripMenuItem moveDownToolStripMenuItem1;
        private ToolStripMenuItem cutSheetsToolStripMenuItem1;
        private ToolStripMenuItem insertCutSheetsToolStripMenuItem1;
        private DataGridViewTextBoxColumn SheetOrder;
        private DataGridViewTextBoxColumn SheetNumber;
        private DataGridViewTextBoxColumn SheetTitle;
        private DataGridViewTextBoxColumn SheetName;
        private DataGridViewTextBoxColumn SheetDescription;
        /// <summary>
        /// MainMenu_Load finds the combo columns by DataPropertyName ("ComponentName", "County1" to
        /// "County3"), not by these field names, so renaming a field does not affect which column
        /// gets the drop-down items.
        /// </summary>
        private DataGridViewComboBoxColumn ComponentName;
        private DataGridViewTextBoxColumn FPID1;
        private DataGridViewTextBoxColumn FPID2;
        private DataGridViewTextBoxColumn FPID3;
        private DataGridViewComboBoxColumn County1;
        private DataGridViewComboBoxColumn County2;
        private DataGridViewComboBoxColumn County3;
        private DataGridViewTextBoxColumn RoadNumber;
        private DataGridViewTextBoxColumn ProjectDescription;
        private DataGridViewTextBoxColumn StructProjectName;
        private DataGridViewTextBoxColumn DstFilePath;
        private DataGridViewTextBoxColumn DwgFilePath;
        private DataGridViewTextBoxColumn DesignedBy;
        private DataGridViewTextBoxColumn DesignCheckedBy;
        private DataGridViewTextBoxColumn DrawnBy;
        private DataGridViewTextBoxColumn DrawingCheckedBy;
        public DataGridView dataGridViewSheets;
        private BindingSource eCSOSheetDataBindingSource;
        private DataGridViewTextBoxColumn componentRefIdDataGridViewTextBoxColumn;
        private DataGridViewComboBoxColumn componentNameDataGridViewComboBoxColumn;
        private DataGridViewTextBoxColumn originalComponentNameDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn sheetOrderDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn sheetNumberDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn sheetTitleDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn sheetNameDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn sheetTypeNameDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn sheetDescriptionDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn originalSheetNumberDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn originalSheetTitleDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn originalSheetNameDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn sheetLayoutNameDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn fPID1DataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn fPID2DataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn fPID3DataGridViewTextBoxColumn;
        private DataGridViewComboBoxColumn county1DataGridViewComboBoxColumn;
        private DataGridViewComboBoxColumn county2DataGridViewComboBoxColumn;
        private DataGridViewComboBoxColumn county3DataGridViewComboBoxColumn;
        private DataGridViewTextBoxColumn roadNumberDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn projectDescriptionDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn structProjectNameDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn dstFilePathDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn dstCreateDateDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn dstModifiedDateDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn dwgFilePathDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn designedByDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn designCheckedByDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn drawnByDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn drawingCheckedByDataGridViewTextBoxColumn;
        private DataGridViewCheckBoxColumn needsSavingDataGridViewCheckBoxColumn;

        #region INITIAL_DECLARARATIONS

        /// <summary>
        /// Stays -1 until ExtractSheetSetFileData sets it to the highest extracted revision plus
        /// one. A project whose highest revision is 3 gives 4.
        /// </summary>
        int nextAvailableRevisionNumber = -1;
        /// <summary>
        /// LoadProject sets this to true when the extracted highest revision number is above zero.
        /// </summary>
        bool isRevisedProject = false;
        bool isActiveRevision = false;

        /// <summary>
        /// The getter returns the form's own list, not a copy, so callers that change it change the
        /// list the form works on. LoadMasterSheetDataList later swaps in a new list, and a
        /// reference taken before that no longer matches the field.
        /// </summary>
        public List<ECSO_SheetData> MasterSheetDataList { get { return masterSheetDataList; } set { masterSheetDataList = value; } }
        private List<ECSO_SheetData> masterSheetDataList = new List<ECSO_SheetData>();
        private List<ECSO_SheetData> cutSheetsDataList = new List<ECSO_SheetData>();


        /// <summary>
        /// Built with the defaults of 50 entries under "Projects". MainMenu_Load fills it from the
        /// registry and the FormClosing handler saves it back.
        /// </summary>
        private MRUManager mruManager = new MRUManager();
        /// <summary>
        /// The folder browser starts here. MainMenu_Load fills it from the local-machine registry.
        /// </summary>
        private string projectLookupDirectory = "";
        /// <summary>
        /// An empty string means no project is open. OpenProject and OpenRecentProject test for ""
        /// to decide whether to ask about closing the current project first.
        /// </summary>
        private string projectRoot = "";

        public string ProjectLookupDirectory { get { return projectLookupDirectory; } set { projectLookupDirectory = value; } }
        
        public string ProjectRoot { get { return projectRoot; } set { projectRoot = value; } }


        /// <summary>
        /// ExtractSheetSetFileData resets this to false each time a project's data is extracted.
        /// </summary>
        bool manualSortOrder = false;

        public SSOManifestXMLData SSOManifestXMLData { get { return ssoManifestXMLData; } set { ssoManifestXMLData = value; } }
        private SSOManifestXMLData ssoManifestXMLData = new SSOManifestXMLData();

        /// <summary>
        /// ExtractSheetSetFileData replaces this object with each extraction. The revision label,
        /// the revision counter and the .dst list view are all filled from it.
        /// </summary>
        public ECSO_ProjectData masterProjectData = new ECSO_ProjectData();

        internal Settings AppSettings { get { return appSettings; } set { appSettings = value; } }
        /// <summary>
        /// Starts as Settings.Default. The registry key and value names for the saved column
        /// display, and the title bar text, come from it.
        /// </summary>
        private Settings appSettings = Settings.Default;

        public bool IsActiveRevision {
            get { return isActiveRevision; }
            set { isActiveRevision = value; }
        }
        private IContainer components = null;

        #endregion

        /// <summary>
        /// Only the controls are built here. Registry reads, the column setup and the enabling of
        /// controls are done in MainMenu_Load.
        /// </summary>
        public MainMenu()
        {
            InitializeComponent();

        }
        private void MainMenu_Load(object sender, EventArgs e)
        {
            // Reads the value "PELTELIN2026.C3D.PROJECTS" under the local-machine key
            // "SOFTWARE\PELTELIN\PELTELIN2026.C3D". The folder browser uses it as its starting
            // folder.
            this.projectLookupDirectory = PELTELIN.CADD.Common.Core.Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + MainMenu.ReleaseVersion, MainMenu.ReleaseVersion + ".PROJECTS");
            
            string CVL3DPROFILENAME = 		      MainMenu.Civil3DProfileName;
            string ACADPROFILENAME = 		      MainMenu.AutoCADProfileName;

            string ACADPROGID =                   PELTELIN.CADD.Common.Core.Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + MainMenu.ReleaseVersion + "\\AutoCAD", "ProgID");
            string ACADDATAPATH = 			      PELTELIN.CADD.Common.Core.Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + MainMenu.ReleaseVersion + "\\AutoCAD", "DataPath");
            // The .LOCAL, .PROJECTS and .SERVER settings are each read twice: once from an
            // environment variable and once from a registry value, both named ReleaseVersion plus
            // the suffix.
            string LOCALENVIRONMENT = 		      Environment.GetEnvironmentVariable(MainMenu.ReleaseVersion +                   ".LOCAL");
            string LOCALREGISTRY = 			      PELTELIN.CADD.Common.Core.Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + MainMenu.ReleaseVersion,                 MainMenu.ReleaseVersion +                   ".LOCAL");
            string PROJECTSENVIRONMENT = 	      Environment.GetEnvironmentVariable(MainMenu.ReleaseVersion +                   ".PROJECTS");
            string PROJECTSREGISTRY = 		      PELTELIN.CADD.Common.Core.Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + MainMenu.ReleaseVersion,                 MainMenu.ReleaseVersion +                   ".PROJECTS");
            string SERVERENVIRONMENT = 		      Environment.GetEnvironmentVariable(MainMenu.ReleaseVersion +                   ".SERVER");
            string SERVERREGISTRY = 		      PELTELIN.CADD.Common.Core.Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + MainMenu.ReleaseVersion,                 MainMenu.ReleaseVersion +                   ".SERVER");

            // Clears the in-memory MRU list and rebuilds it from the numbered registry values, so
            // it must run before any project adds an entry.
            mruManager.LoadSettingsFromRegistry();

            // Load user settings for the displayed sheet columns.
            var registryKey = Registry.CurrentUser.CreateSubKey(appSettings.UserRegistrySheetColumnDisplay);
            // GetValue returns null when the value does not exist, and then every column keeps its
            // current visibility. A value stored as anything other than a multi-string makes this
            // cast throw.
            string[] selectedColumns = (string[])registryKey.GetValue(appSettings.SelectedColumnsRegistryName);
            if (selectedColumns != null)
            {
                foreach (DataGridViewColumn column in dataGridViewSheets.Columns)
                {
                    // The match is exact and uses DataPropertyName. When a saved list exists, any
                    // column whose property name is not in it is hidden, including a column bound
                    // to no property.
                    if(selectedColumns.Contains(column.DataPropertyName))
                    {
                        column.Visible = true; 
                    }
                    else 
                    {
                        column.Visible = false; 
                    }
                }
            }

            // Populate DataGridView Control Boxes
            ComponentsXMLData componentsXMLData = PELTELIN.CADD.Common.Core.Utilities.GetDefaultSheetComponents();
            List <CountyData> counties = PELTELIN.CADD.Common.Core.Counties.GetCounties();
            foreach (DataGridViewColumn col in dataGridViewSheets.Columns)
            {
                if (col.DataPropertyName == "ComponentName")
                {
                    // The cast assumes the column bound to ComponentName is a combo column. Any
                    // other column type would throw here.
                    DataGridViewComboBoxColumn cmbColSheetComponent = (DataGridViewComboBoxColumn)col;
                    foreach (ComponentsXMLData.ComponentData component in componentsXMLData.ComponentsList) 
                    {
                        cmbColSheetComponent.Items.Add(component.ComponentName);
                    }
                }
                else if (col.DataPropertyName == "County1" || col.DataPropertyName == "County2" || col.DataPropertyName == "County3")
                {
                    DataGridViewComboBoxColumn cmbColSheetCounty = (DataGridViewComboBoxColumn)col;
                    // The empty first item gives a county cell a valid blank choice. A sheet with
                    // only County1 set can then show empty County2 and County3 cells.
                    cmbColSheetCounty.Items.Add("");
                    foreach (CountyData county in counties) 
                    {
                        cmbColSheetCounty.Items.Add(county.Name);
                    }
                }
            }
            // Display Read-Only columns with a Gray background
            foreach (DataGridViewColumn column in dataGridViewSheets.Columns)
            {
                if (column.ReadOnly) 
                { 
                    // This runs over all columns after the visibility step, so hidden read-only
                    // columns are shaded too and look right if they are shown later.
                    column.DefaultCellStyle.BackColor = Color.FromArgb(235,235,235);
                }
            }

            // The order matters. Everything is switched off first, then only the Project and Open
            // menu items, the Exit menu item and the Exit button are switched back on until a
            // project loads.
            DisableAllFormControls();
            EnableDefaultFormControls();

            this.Text = string.Format("SheetSet Organizer (Version {0}) - " + appSettings.MainWindowTitleBarText, Assembly.GetExecutingAssembly().GetName().Version);

        }

        #region FORM_CONTROLS_ENABLED_DISABLED

        /// <summary>
        /// This also turns off Open, Project and Exit. A caller must follow it with
        /// EnableDefaultFormControls, or the user cannot open a project or leave through the menu
        /// or the button.
        /// </summary>
        private void DisableAllFormControls()
        {
            openToolStripMenuItem.Enabled = false;
            projectToolStripMenuItem.Enabled = false;

            closeToolStripMenuItem.Enabled = false;
            saveChangesToolStripMenuItem.Enabled = false;
            recentProjectsToolStripMenuItem.Enabled = false;
            exitToolStripMenuItem.Enabled = false;

            editToolStripMenuItem.Enabled = false;
            reOrderSheetsToolStripMenuItem.Enabled = false;
            reNumberSheetsToolStripMenuItem.Enabled = false;

            // The sheet-related controls are switched off here together with the menus and buttons
            // below, which mirrors DisableSheetDisplayControls.
            DataGridViewColumnSelector(false);

            // Sheet List Data
            lblSheetDisplayedTotal.Enabled = false;
            lblSheetsSelectedTotal.Enabled = false;
            btnSelectAllSheets.Enabled = false;
            btnDeselectAllSheets.Enabled = false;
            btnInvertSheetSelection.Enabled = false;

            btnSaveChanges.Enabled = false;
            btnExit.Enabled = false;

        }
        /// <summary>
        /// Only these four controls are turned on. Close, Save Changes, Recent Projects and the
        /// sheet controls keep whatever state they had before.
        /// </summary>
        private void EnableDefaultFormControls()
        {
            projectToolStripMenuItem.Enabled = true;
            openToolStripMenuItem.Enabled = true;
            exitToolStripMenuItem.Enabled = true;
            btnExit.Enabled = true;
        }

        /// <summary>
        /// The decision uses the row count. With zero rows it switches everything off through
        /// DisableSheetDisplayControls instead of leaving the controls as they were.
        /// </summary>
        private void EnableSheetDisplayControls()
        {
            if (dataGridViewSheets.Rows.Count > 0)         // using dataGridviewSheets.Rows.Count > 0 instead because the SelectedRows count is not 'reset' until the Sheet->Select All method is performed.  
                                                           // Selected Rows can be inaccurate when using this method.  
            {
                editToolStripMenuItem.Enabled = true;
                reOrderSheetsToolStripMenuItem.Enabled = true;
                reNumberSheetsToolStripMenuItem.Enabled = true;

                lblSheetDisplayedTotal.Enabled = true;
                lblSheetsSelectedTotal.Enabled = true;
                btnSelectAllSheets.Enabled = true;
                btnDeselectAllSheets.Enabled = true;
                btnInvertSheetSelection.Enabled = true;
                DataGridViewColumnSelector(true);
            }
            else
            {
                DisableSheetDisplayControls();
            }
        }

        /// <summary>
        /// This switches off the same set of controls that EnableSheetDisplayControls switches on,
        /// so the two calls can alternate.
        /// </summary>
        private void DisableSheetDisplayControls()
        {
            DataGridViewColumnSelector(false);
            
            editToolStripMenuItem.Enabled = false;
            reOrderSheetsToolStripMenuItem.Enabled = false;
            reNumberSheetsToolStripMenuItem.Enabled = false;

            lblSheetDisplayedTotal.Enabled = false;
            lblSheetsSelectedTotal.Enabled = false;
            btnSelectAllSheets.Enabled = false;
            btnDeselectAllSheets.Enabled = false;
            btnInvertSheetSelection.Enabled = false;

        }

        #endregion

        #region OPEN_CLOSE_PROJECT_FUNCTIONS

        private void OpenProject()
        {
            // A non-empty projectRoot means a project is open, and it must be closed before
            // another one can be chosen.
            if (projectRoot != "")
            {
                // Ask the User if they want to close the currently opened Project.
                DialogResult result = MessageBox.Show("Close Existing Project?", "Open Project", MessageBoxButtons.YesNo, MessageBoxIcon.Question);

                // "No" or closing the prompt leaves the current project open and does nothing
                // else. A false result from CloseProject also stops here without asking for a
                // folder.
                if (result == DialogResult.Yes)
                {
                    // Close the Project if we are allowed to.
                    if (CloseProject() == true)
                    {
                        // Ask the User to Select the Project Root Folder...only if the Close Project method returns a True response value.
                        if (SelectProjectRootFolder() == true)
                        {
                            // Since we are reopening a project instead of creating a new one. We dont have to recreate the datagridview
                            this.Refresh();

                            // Try to Open Selected Project Root Folder.
                            if (LoadProject() == true)
                            {
                                // projectRoot now holds the folder picked in the dialog, so the
                                // message names the project that was just loaded.
                                MessageBox.Show("Project: " + projectRoot + " Successfully Loaded!", "Open Project", MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                // Failure Opening Project, so close it.
                                CloseProject();

                                // Called after CloseProject, so Open, Project and Exit end up
                                // enabled whatever state the failed load left behind.
                                EnableDefaultFormControls();
                            }
                        }
                    }
                }
            }
            else
            {
                // Ask the User to Select the Project Root Folder.
                if (SelectProjectRootFolder() == true)
                {
                    // Since we are reopening a project instead of creating a new one. We dont have to recreate the datagridview
                    this.Refresh();

                    // Try to Open Selected Project Root Folder.
                    if (LoadProject() == true)
                    {
                        MessageBox.Show("Project: " + projectRoot + " Successfully Loaded!", "Open Project", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else
                    {
                        // Failure Opening Project, so close it.
                        CloseProject();
                        EnableDefaultFormControls();
                    }
                }
            }
        }

        /// <summary>
        /// Follows the same flow as OpenProject, but the folder comes from the argument instead of
        /// the folder dialog.
        /// </summary>
        private void OpenRecentProject(string projectRootDirectoryPath)
        {
            if (projectRoot != "")
            {
                // Ask the User if they want to close the currently opened Project.
                DialogResult result = MessageBox.Show("Close Existing Project?", "Open Recent Project", MessageBoxButtons.YesNo, MessageBoxIcon.Question);

                if (result == DialogResult.Yes)
                {
                    // Close the Project if we are allowed to.
                    if (CloseProject() == true)
                    {
                        // LoadProject reads the projectRoot field, not a parameter, so the path
                        // must be stored before the call.
                        projectRoot = projectRootDirectoryPath;

                        // Try to Open Selected Project Root Folder.
                        if (LoadProject() == true)
                        {
                            MessageBox.Show("Project: " + projectRoot + " Successfully Loaded!", "Open Recent Project", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        else
                        {
                            // Failure Opening Project, so close it.
                            CloseProject();

                            EnableDefaultFormControls();
                        }
                    }
                }
            }
            else
            {
                // No project is open, so the path is stored and loaded straight away without a
                // close prompt.
                projectRoot = projectRootDirectoryPath;

                // Try to Open Selected Project Root Folder.
                if (LoadProject() == true)
                {
                    MessageBox.Show("Project: " + projectRoot + " Successfully Loaded!", "Open Recent Project", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    // Failure Opening Project, so close it.
                    CloseProject();
                    EnableDefaultFormControls();
                }
            }
        }

        private bool SelectProjectRootFolder()
        {
            // Assume Directory Path does not Exist
            bool projectRootFolderPathFound = false;

            // Select Project Root Folder Path Dialog Box
            try
            {
                // The dialog opens at the folder read from the registry. If that value is empty,
                // the dialog's own default is used.
                folderBrowserDialog1.SelectedPath = projectLookupDirectory;

                DialogResult result = folderBrowserDialog1.ShowDialog();

                // Cancel or closing the dialog clears projectRoot to "", so the form then counts
                // as having no project open.
                if (result == DialogResult.OK)
                {
                    projectRoot = folderBrowserDialog1.SelectedPath;
                    projectRootFolderPathFound = true;
                }
                else
                {
                    // User selected cancel or the form was closed.
                    projectRoot = "";
                }
            }
            catch (System.Exception ex)
            {
                // After an exception, projectRoot keeps its previous value and the method returns
                // false.
                MessageBox.Show("Error: " + ex.Message, "Select Project Root Folder");
            }
            return projectRootFolderPathFound;
        }

        /// <summary>
        /// The checks run in order: the folder exists, its structure is valid, it holds a
        /// non-template .dst file, and no .dst file is read-only. The first check that fails shows
        /// its message and returns false. The finally block restores the cursor on every return.
        /// </summary>
        private bool LoadProject()
        {
            // Return Flag 
            bool loadProjectSuccess = false;

            try
            {
                // Show the Wait Cursor
                Cursor.Current = Cursors.WaitCursor;

                // Verify Project Root Directory Exists
                if (System.IO.Directory.Exists(projectRoot))
                {
                    // Verify the Valid Project Structure
                    if (PELTELIN.CADD.Common.Core.Utilities.IsValidProjectStructure(projectRoot))
                    {
                        // Checked before the read-only test, so a folder that holds only template
                        // .dst files is reported as having none, even if those templates are
                        // read-only.
                        if (ContainsSheetSetFiles(projectRoot) == true)
                        {
                            if (SheetSetFilesNotReadOnly(projectRoot) == true)
                            {
                                // Populate SheetSetData from AutoCAD
                                if (ExtractSheetSetFileData() == false)
                                {
                                    // ExtractSheetSetFileData has already shown its own error
                                    // message, so this branch returns without another one.
                                    return loadProjectSuccess;
                                }

                                // This reads the masterProjectData that was just extracted, so it
                                // must stay after ExtractSheetSetFileData.
                                if (masterProjectData.HighestRevisionNumber > 0) 
                                { 
                                    isRevisedProject = true;
                                }

                                // Populate Component File List View
                                PopulateDSTFilesListView();

                                // Populate TreeView Control with Sheet Classification Names
                                InitializeComponentsTreeView();

                                // Create Master Sheet List
                                LoadMasterSheetDataList();

                                // Runs only after every step above has succeeded, so a project
                                // that fails to load is not passed to UpdateMRUList from this
                                // branch.
                                UpdateMRUList();

                                // Successfully LoadedProject
                                loadProjectSuccess = true;
                                
                                return loadProjectSuccess;
                            }
                            else 
                            {
                                MessageBox.Show("The property settings for one or more .dst file is currently set to READ-ONLY. Remove the READ-ONLY setting in order to successfully load the project.\n", "Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return loadProjectSuccess;
                            }
                        }
                        else
                        {
                            MessageBox.Show("No .dst file(s) were found in this Project Directory. Please check your Project directory path and try again.\n", "Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return loadProjectSuccess;
                        }
                    }
                    else
                    {
                        MessageBox.Show("Invalid Project Structure!\n\nExisting Projects must contain the following items:\n\n   * a \"\\_meta_info\\projectId.xml\" file.\n   * a \"\\_meta_info\\manifest.xml\" file.\nor\n   * a \"\\_meta_info\\ProjectPropertiesXXXXXX-X-X-X-XX.xml\" file.\n", "Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return loadProjectSuccess;
                    }
                }
                else
                {
                    MessageBox.Show("Project Directory Not Found!\n\nUnable to locate the Project's Root Directory at:\n\"" + projectRoot + "\\\"", "Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    // Unlike the other failure branches, a missing folder also calls UpdateMRUList
                    // before returning false.
                    UpdateMRUList();
                    return loadProjectSuccess;
                }
            }
            catch (Exception ex)
            {
                // An exception from any step lands here. Steps that finished before the throw,
                // such as a list view that was already filled, keep their effects.
                MessageBox.Show("Unable to Load Project!\n\nError Message: " + ex.Message, "Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return loadProjectSuccess;
            }
            finally
            {
                // Restore to the Default Cursor
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Replaces the project data from the folder in projectRoot and sets the revision counter
        /// and the revision label from it. It returns false after showing a message when the
        /// extraction throws.
        /// </summary>
        private bool ExtractSheetSetFileData()
        {
            // Return Flag.
            bool extractSheetSetDataFromFilesSuccess = false;

            try
            {
                // Primary data extraction method for the SheetSetOrganizer Release.
                masterProjectData = SheetSetDataExtractor.ExtractProjectDataFromAutoCAD(projectRoot);
                manualSortOrder = false;

                // A highest revision of 0 gives 1, and a highest revision of 2 gives 3.
                nextAvailableRevisionNumber = masterProjectData.HighestRevisionNumber + 1;
                if (masterProjectData.HighestRevisionNumber > 0)
                {
                    // With a highest revision of 2 the label reads "Current Revision #: 2". With
                    // no revisions it is hidden and disabled.
                    lblCurrentRevision.Text = "Current Revision #: " + masterProjectData.HighestRevisionNumber.ToString();
                    lblCurrentRevision.Show();
                    lblCurrentRevision.Enabled = true;
                }
                else
                {
                    lblCurrentRevision.Text = "Current Revision #:";
                    lblCurrentRevision.Hide();
                    lblCurrentRevision.Enabled = false;
                }

                // It we get to this point without failure, then the data extraction was successfull.
                extractSheetSetDataFromFilesSuccess = true;

                return extractSheetSetDataFromFilesSuccess;
            }
            catch (Exception ex)
            {
                string exceptionMessage = ex.Message.ToString();
                MessageBox.Show("Unable to Extract Sheet Set File Data\n\nError: " + ex.Message + "\n\nPlease check Log File for further details.", "Extract SheetSet File Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return extractSheetSetDataFromFilesSuccess;
            }
        }

        /// <summary>
        /// Returns true as soon as any file matching "*.dst*" anywhere under the folder is not one
        /// of the six template names, and false when every match is a template or nothing matches.
        /// </summary>
        private bool ContainsSheetSetFiles(string projectDirPath)
        {
            DirectoryInfo dirInfo = new DirectoryInfo(projectDirPath);
            FileInfo[] projectFiles;

            // The pattern also matches names that continue after ".dst", and the search covers all
            // subfolders.
            projectFiles = dirInfo.GetFiles("*.dst*", SearchOption.AllDirectories);

            // Sheet Set DST Files are "hidden" in their directories and the Wildcard search criteria method wont take this into the condierstion.
            // So this code is added to ignore "known" template .dst files.  
            foreach (FileInfo file in projectFiles)
            {
                // The comparison is exact and case-sensitive. "Project.dst" returns true here,
                // while a folder that holds only "PELTELIN ROW.dst" returns false.
                if (file.Name != "PELTELIN ARCHTECTURAL.dst" && file.Name != "PELTELIN GEOLOGIST.dst" && file.Name != "PELTELIN LANDSCAPE ARCHITECT.dst" && file.Name != "PELTELIN MASTER SHEET SET TEMPLATE.dst" && file.Name != "PELTELIN ROW.dst" && file.Name != "PELTELIN SURVEYING.dst")
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Uses the same file search as ContainsSheetSetFiles but does not skip the template names,
        /// so a read-only template file also makes this return false.
        /// </summary>
        private bool SheetSetFilesNotReadOnly(string projectDirPath)
        {
            try
            {
                // Verify that the file is not ReadOnly
                DirectoryInfo dirInfo = new DirectoryInfo(projectDirPath);
                FileInfo[] projectFiles = dirInfo.GetFiles("*.dst*", SearchOption.AllDirectories);

                foreach (FileInfo file in projectFiles)
                {
                    if (file.IsReadOnly) { return false; }
                }
            }
            catch (Exception ex)
            {
                // An exception during the scan is shown, and execution falls through to return
                // true.
                MessageBox.Show(ex.Message);
            }

            return true;
        }

        private void PopulateDSTFilesListView()
        {
            ListViewItem listViewItem = null;
            ListViewItem.ListViewSubItem path_subItem = null;
            ListViewItem.ListViewSubItem description_subItem = null;

                // The old items are cleared first, so reloading a project replaces the list
                // instead of adding to it.
                listViewDSTFiles.Items.Clear();

            // Each sheet set in masterProjectData becomes one item, and every item starts
            // unchecked.
            foreach (ECSO_SheetSetData sheetSetData in masterProjectData.SheetSetDataList)
            {
                listViewItem = new ListViewItem(sheetSetData.FileName);
                listViewItem.Name = "FileName";
                listViewItem.Checked = false;

                path_subItem = new ListViewItem.ListViewSubItem();
                path_subItem.Text = sheetSetData.DirectoryPath;
                path_subItem.Name = "DirectoryPath";

                description_subItem = new ListViewItem.ListViewSubItem();
                description_subItem.Text = sheetSetData.Description;
                description_subItem.Name = "Description";

                // The subitems are added in this order so they line up with the directory-path and
                // description columns after the file name.
                listViewItem.SubItems.Add(path_subItem);
                listViewItem.SubItems.Add(description_subItem);

                listViewDSTFiles.Items.Add(listViewItem);
            }

            // The columns are sized to their contents only after every item has been added.
            listViewDSTFiles.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent);
            listViewDSTFiles.Refresh();
        }

        private void LoadMasterSheetDataList()
        {
            // Clear empties the old list instance before the field is pointed at the new one, so
            // anyone still holding the old list through MasterSheetDataList sees it empty.
            masterSheetDataList.Clear();

            masterSheetDataList = GetProjectSheetData();

            if (masterSheetDataList.Count > 0)
            {
                // An empty list skips both steps. The order codes are recalculated first, and then
                // Sort orders the list with ECSO_SheetData's own comparison.
                ReCalculateSheetOrderCodes(masterSheetDataList);
                masterSheetDataList.Sort();
            }
        }
        #endregion
    }
}
