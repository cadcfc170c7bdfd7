/*
 * The main form of the sheet set organizer keeps the open project's state: the project data, the
 * master and cut sheet lists, signatory data, the manifest and a most-recently-used list. Its
 * designer controls are declared here and wired up in the constructor. On load it sets the project
 * lookup directory from the environment helper and loads the recent-project list. It then applies
 * the user's saved grid column choices from the registry, fills the component and county drop-down
 * columns, greys read-only columns and sets the startup enabled state of the controls. The enable
 * and disable helpers switch controls in groups: startup defaults, project-loaded commands and
 * sheet-level commands. The sheet-level group depends on whether the sheet grid has any rows, so
 * it has to be refreshed after the grid is filled or emptied.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing;
using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Common;
using Microsoft.Win32;

namespace SheetSetOrganizer
{
    public partial class MainMenu : Form
    {
        #region Member Variables
        /// <summary>
        /// Created in InitializeToolMenuBar, which the constructor calls, so it is set before
        /// MainMenu_Load runs; it hosts the toolBar control.
        /// </summary>
        private ToolBarManager toolBarManager;
        /// <summary>
        /// Starts empty and is overwritten in MainMenu_Load with
        /// PELTELINAutoCADEnvironment.ProjectsDirectoryReg, so any value set earlier through
        /// ProjectLookupDirectory is replaced when the form loads.
        /// </summary>
        private string projectLookupDirectory = "";
        /// <summary>
        /// Starts as an empty string rather than null; it is read and replaced only through the
        /// ProjectRoot property in this code.
        /// </summary>
        private string projectRoot = "";
        private bool isRevisedProject = false;
        /// <summary>
        /// Defaults to false and is exposed read/write through IsActiveRevision, so other code can
        /// flip it.
        /// </summary>
        private bool isActiveRevision = false;
        private bool manualSortOrder = false;
        private int nextAvailableRevisionNumber = -1;

        /// <summary>
        /// Public field created up front, so it is never null when the form starts, though callers
        /// can assign a new instance.
        /// </summary>
        public ECSO_ProjectData masterProjectData = new ECSO_ProjectData();
        /// <summary>
        /// The MasterSheetDataList setter swaps in a whole new list object, so any code still
        /// holding the old reference keeps reading the old list.
        /// </summary>
        List<ECSO_SheetData> masterSheetDataList = new List<ECSO_SheetData>();
        List<ECSO_SheetData> cutSheetsDataList = new List<ECSO_SheetData>();        
        List<SignatoryXMLData> signatoryXMLDataList = new List<SignatoryXMLData>();
        List<string> signedProjectFilesList = new List<string>();

        /// <summary>
        /// Created eagerly like the project data and replaceable through the SSOManifestXMLData
        /// property.
        /// </summary>
        SSOManifestXMLData ssoManifestXMLData = new SSOManifestXMLData();
        
        /// <summary>
        /// Its saved entries are loaded from the registry in MainMenu_Load, before any
        /// recent-project handling can run.
        /// </summary>
        private MRUManager mruManager = new MRUManager();
        
        /// <summary>
        /// Bound to Properties.Settings.Default and used for the registry key and value names that
        /// hold column choices and for the title bar text; the AppSettings property can replace it.
        /// </summary>
        private Properties.Settings appSettings = Properties.Settings.Default;
        #endregion

        #region Form Controls
        /// <summary>
        /// Designer container that collects components so they are disposed together with the form.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem openToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem projectToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem closeToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aboutToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripMenuItem recentProjectsToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
        private System.Windows.Forms.TabControl tabControlLayout;
        private System.Windows.Forms.BindingSource subSetDataListBindingSource;
        private System.Windows.Forms.ToolStripMenuItem settingsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem userSettingsToolStripMenuItem;
        private System.Windows.Forms.ToolTip treeViewNodeToolTip;
        private System.ComponentModel.BackgroundWorker MainMenubgrdWorker;
        private System.Windows.Forms.ToolStripMenuItem reportsToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem allSheetsReportToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem outOfDatePlotFileReportToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ImageList imageListComponents;
        private System.Windows.Forms.TabPage tabSheetOrganizer;
        internal System.Windows.Forms.Label lblSheetsSelectedTotal;
        private System.Windows.Forms.Button btnInvertSheetSelection;
        private System.Windows.Forms.Button btnDeselectAllSheets;
        private System.Windows.Forms.Button btnSelectAllSheets;
        /// <summary>
        /// Public so other classes can reach the grid; its row count decides whether
        /// EnableSheetDisplayControls turns the sheet-level commands on or off.
        /// </summary>
        public System.Windows.Forms.DataGridView dataGridViewSheets;
        /// <summary>
        /// Exposed through the read-only TextBoxValue property, which hands out the TextBox itself,
        /// so callers can change its text directly.
        /// </summary>
        private System.Windows.Forms.TextBox txtNewCellValue;
        private System.Windows.Forms.ListView listViewDSTFiles;
        private System.Windows.Forms.ColumnHeader FileName;
        private System.Windows.Forms.ColumnHeader FilePath;
        private System.Windows.Forms.ColumnHeader Description;
        internal System.Windows.Forms.Label lblSheetDisplayedTotal;
        private System.Windows.Forms.TreeView treeViewComponents;
        private System.Windows.Forms.ToolStripMenuItem createToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createProjectIndexXMLToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createSheetIndexHTMLToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createProjectPDFToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewProjectPDFDocumentToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator9;
        private System.Windows.Forms.ToolStripMenuItem legendToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem plotToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem allSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem sheetsBySheetSetToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator18;
        private System.Windows.Forms.ToolStripMenuItem plotMissingFilesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem missingPlotFileReportToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem editSelectedSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem editSelectedCellsToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator11;
        private System.Windows.Forms.ToolStripMenuItem addForeignSheetToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
        private System.Windows.Forms.ToolStripMenuItem markAsObsoleteToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator10;
        private System.Windows.Forms.ToolStripMenuItem reOrderSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem moveUpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem moveDownToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem cutSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem insertCutSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator15;
        private System.Windows.Forms.ToolStripMenuItem plotSelectedSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createRevisionSheetNDXhtmToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createRevisionpdfToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createRevisionProjectpdfToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewRevisionPDFToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator21;
        private System.Windows.Forms.StatusStrip projectStatusStrip;
        private System.Windows.Forms.ToolStripStatusLabel projectToolStripStatusLabel;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;
        private System.Windows.Forms.ToolStripMenuItem viewRevisionProjectpdfDocumentToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem allOutofDateSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewSheetIndexHTMLToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewRevisionSheetNDXReportToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem refreshToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator12;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator13;
        private System.Windows.Forms.CheckBox chboxShowObsolete;
        private System.Windows.Forms.ToolStripMenuItem revisionsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createNewRevisionToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem addToCurrentRevisionToolStripMenuItem;
        /// <summary>
        /// Public, like saveChangesToolStripMenuItem, so other classes can toggle saving; the
        /// disable helpers here switch both off.
        /// </summary>
        public System.Windows.Forms.Button btnSaveChanges;
        public System.Windows.Forms.ToolStripMenuItem saveChangesToolStripMenuItem;
        internal System.Windows.Forms.Label lblCurrentRevision;
        private System.Windows.Forms.ToolStripMenuItem errorLogToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator14;
        private System.Windows.Forms.ToolStripMenuItem toolsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem validationToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem validateSheetChangesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem validatePlotFilesToolStripMenuItemold;
        private System.Windows.Forms.ToolStripMenuItem validateProjectFilesToolStripMenuItem;
        private System.Windows.Forms.Button btnExit;
        private System.Windows.Forms.BindingSource eCSOSubSetDataBindingSource;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator16;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator17;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator19;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator26;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator25;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator20;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator22;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator23;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator24;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator28;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator29;
        private System.Windows.Forms.Button btnInvertSheetSetSelection;
        private System.Windows.Forms.Button btnDeselectAllSheetSets;
        private System.Windows.Forms.Button btnSelectAllSheetSets;
        private System.Windows.Forms.GroupBox groupBoxSheets;
        private System.Windows.Forms.GroupBox groupBoxSubsets;
        private System.Windows.Forms.GroupBox groupBoxSheetSets;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.ToolStripMenuItem reNumberSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem foreignSheetsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem importForeignSheetsToolStripMenuItem;
        private System.Windows.Forms.OpenFileDialog openForeignFilesDialog;
        private System.Windows.Forms.ImageList toolBarImageList;
        /// <summary>
        /// A classic ToolBar that InitializeToolMenuBar hands to toolBarManager with
        /// DockStyle.None.
        /// </summary>
        private System.Windows.Forms.ToolBar toolBar;
        private System.Windows.Forms.ToolBarButton OpenToolBarButton;
        private System.Windows.Forms.ToolBarButton SaveToolBarButton;
        private System.Windows.Forms.ToolBarButton PlotToolBarButton;
        private System.Windows.Forms.ToolBarButton SheetNDXhtmToolBarButton;
        private System.Windows.Forms.ToolBarButton ProjectIndexXmlToolBarButton;
        private System.Windows.Forms.ToolBarButton ProjectPDFToolBarButton;
        private System.Windows.Forms.ToolBarButton ForeignSheetsToolBarButton;
        private System.Windows.Forms.ToolBarButton UnPlottedSheetsReportToolBarButton;
        /// <summary>
        /// Its Checked state is set from toolBar.Visible when the toolbar is built.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem menuViewToolbars;
        private System.Windows.Forms.ToolStripMenuItem editForeignSheetsToolStripMenuItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn SheetOrder;
        private System.Windows.Forms.DataGridViewCheckBoxColumn MarkedAsObsolete;
        private System.Windows.Forms.DataGridViewTextBoxColumn SheetNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn SheetTitle;
        private System.Windows.Forms.DataGridViewTextBoxColumn SheetName;
        private System.Windows.Forms.DataGridViewTextBoxColumn SheetDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn OriginalSheetNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn OriginalSheetTitle;
        private System.Windows.Forms.DataGridViewTextBoxColumn OriginalSheetName;
        /// <summary>
        /// MainMenu_Load finds this column, and ComponentName, by their Name strings and fills both
        /// with the same component names, so renaming either column in the designer would leave its
        /// list empty.
        /// </summary>
        private System.Windows.Forms.DataGridViewComboBoxColumn OriginalComponentName;
        private System.Windows.Forms.DataGridViewTextBoxColumn SheetLayoutName;
        private System.Windows.Forms.DataGridViewComboBoxColumn ComponentName;
        private System.Windows.Forms.DataGridViewCheckBoxColumn AllowPlotting;
        private System.Windows.Forms.DataGridViewCheckBoxColumn Signed;
        private System.Windows.Forms.DataGridViewTextBoxColumn FPID1;
        private System.Windows.Forms.DataGridViewTextBoxColumn FPID2;
        private System.Windows.Forms.DataGridViewTextBoxColumn FPID3;
        /// <summary>
        /// County1, County2 and County3 are matched by Name in MainMenu_Load and each gets a blank
        /// entry followed by every county name.
        /// </summary>
        private System.Windows.Forms.DataGridViewComboBoxColumn County1;
        private System.Windows.Forms.DataGridViewComboBoxColumn County2;
        private System.Windows.Forms.DataGridViewComboBoxColumn County3;
        private System.Windows.Forms.DataGridViewTextBoxColumn RoadNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn ProjectDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn StructProjectName;
        private System.Windows.Forms.DataGridViewTextBoxColumn DstFilePath;
        private System.Windows.Forms.DataGridViewTextBoxColumn DstCreateDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn DstModifiedDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn DwgFilePath;
        private System.Windows.Forms.DataGridViewTextBoxColumn DwgCreateDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn DwgModifiedDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn PlotFilePath;
        private System.Windows.Forms.DataGridViewTextBoxColumn PlotFileCreateDateStr;
        private System.Windows.Forms.DataGridViewTextBoxColumn PlotFileModifiedDateStr;
        private System.Windows.Forms.DataGridViewTextBoxColumn DesignedBy;
        private System.Windows.Forms.DataGridViewTextBoxColumn DesignCheckedBy;
        private System.Windows.Forms.DataGridViewTextBoxColumn DrawnBy;
        private System.Windows.Forms.DataGridViewTextBoxColumn DrawingCheckedBy;
        private System.Windows.Forms.DataGridViewTextBoxColumn ESignature;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator27;
        #endregion

        #region Constructor
        public MainMenu(string[] args)
        {
            // Must run first: InitializeToolMenuBar reads toolBar and menuViewToolbars, which stay
            // null until the designer code creates them.
            InitializeComponent();
            // Builds the toolbar manager before the form is shown, so the toolbar is in place when
            // MainMenu_Load changes button states.
            InitializeToolMenuBar();
        }
        #endregion

        #region Class Property Wrappers
        /// <summary>
        /// Setting this before the form loads has no lasting effect, because MainMenu_Load
        /// overwrites the field.
        /// </summary>
        public string ProjectLookupDirectory
        {
            get { return projectLookupDirectory; }
            set { projectLookupDirectory = value; }
        }
        public string ProjectRoot
        {
          get { return projectRoot; }
          set { projectRoot = value; }
        }
        /// <summary>
        /// The getter returns the live list, so callers that add or remove items change the form's
        /// own master list.
        /// </summary>
        public List<ECSO_SheetData> MasterSheetDataList
        {
          get { return masterSheetDataList; }
          set { masterSheetDataList = value; }
        }
        public SSOManifestXMLData SSOManifestXMLData
        {
          get { return ssoManifestXMLData; }
          set { ssoManifestXMLData = value; }
        }
        public bool IsActiveRevision
        {
          get { return isActiveRevision; }
          set { isActiveRevision = value; }
        }

        /// <summary>
        /// Read-only property, but it returns the control instance, not a copy of its text.
        /// </summary>
        public System.Windows.Forms.TextBox TextBoxValue
        {
          get { return txtNewCellValue; }
        }

        /// <summary>
        /// Internal; assigning a new Settings object changes the key names and title text read by
        /// any later code.
        /// </summary>
        internal Properties.Settings AppSettings
        {
            get { return appSettings; }
            set { appSettings = value; }
        }

        #endregion

        #region Application Event Handling
        //Tool Menu Bar Code -------------------------------------------
        private void InitializeToolMenuBar()
        {         
            
            //Build master Tool Strip
            toolBarManager = new ToolBarManager(this, this);                        
            // Gives the toolbar a caption; the value is a literal and is not taken from
            // appSettings.
            toolBar.Text = "Menu Bar";            
            // DockStyle.None registers the toolbar with the manager without giving it a docking
            // edge.
            this.toolBarManager.AddControl(this.toolBar, DockStyle.None);
            
            // The menu check just copies whatever Visible reports at this point, so the two agree
            // when the form starts; later changes to visibility are not tracked here.
            if (toolBar.Visible)
            {
                this.menuViewToolbars.Checked = true;
            }
            else
            {
                this.menuViewToolbars.Checked = false;
            }
        }
        //---------------------------------------------------------------

        private void MainMenu_Load(object sender, EventArgs e)
        {
            // This assignment is what gives projectLookupDirectory its real value; nothing before
            // the form loads sets it.
            projectLookupDirectory = PELTELINAutoCADEnvironment.ProjectsDirectoryReg;
            string civil3DProfileName = PELTELINAutoCADEnvironment.Civil3DProfileName;
            string autoCADProfileName = PELTELINAutoCADEnvironment.AutoCADProfileName;
            string autoCADProgID = PELTELINAutoCADEnvironment.ProgID;
            string autoCADInstallDir = PELTELINAutoCADEnvironment.InstallationDirectory;
            string pelteLinLocalEnv = PELTELINAutoCADEnvironment.LocalDirectoryEnv;
            string pelteLinLocalReg = PELTELINAutoCADEnvironment.LocalDirectoryReg;
            string pelteLinProjectEnv = PELTELINAutoCADEnvironment.ProjectsDirectoryEnv;
            string pelteLinProjectReg = PELTELINAutoCADEnvironment.ProjectsDirectoryReg;
            string pelteLinServerEnv = PELTELINAutoCADEnvironment.ServerDirectoryEnv;
            string pelteLinServerReg = PELTELINAutoCADEnvironment.ServerDirectoryReg;

            // Loaded before the controls are disabled and re-enabled further down.
            mruManager.LoadSettingsFromRegistry();

            //Columns Selection for User
            RegistryKey key = Registry.CurrentUser.CreateSubKey(appSettings.UserRegistrySheetColumnDisplay);
            // CreateSubKey opens the key under HKEY_CURRENT_USER or creates it, so key is not
            // null; GetValue returns null when no column list has been saved, and then every
            // column keeps its designer visibility.
            string[] columNames = (string[])key.GetValue(appSettings.SelectedColumnsRegistryName);
            if (columNames != null)
            {
                // When a list exists it controls every column: for example, a saved
                // {"SheetNumber","SheetTitle"} shows just those two and hides all others,
                // SheetOrder included.
                foreach (DataGridViewColumn dataGridColumn in dataGridViewSheets.Columns)
                {
                    // Linq Contains does an exact, case-sensitive match on the column Name, not on
                    // its header text.
                    if (columNames.Contains(dataGridColumn.Name))
                    {
                        dataGridColumn.Visible = true;
                    }
                    else
                    {
                        dataGridColumn.Visible = false;
                    }
                }
            }

            //Load Combo Boxes
            ComponentsXMLData componentsData = Utilities.GetDefaultSheetComponents();
            // Fetched once and shared by all three county columns, so they offer the same choices
            // in the same order.
            List<CountyData> countyList = Counties.GetCounties();
            // The component and county lists are added to whatever items the designer already gave
            // each column; running this again would add the names a second time.
            foreach (DataGridViewColumn dataGridColumn in dataGridViewSheets.Columns)
            {
                if (dataGridColumn.Name == "ComponentName")
                {
                    DataGridViewComboBoxColumn combobox = (DataGridViewComboBoxColumn)dataGridColumn;
                    foreach (ComponentsXMLData.ComponentData component in componentsData.ComponentsList)
                    {
                        combobox.Items.Add(component.ComponentName);
                    }
                }
                else if (dataGridColumn.Name == "OriginalComponentName")
                {
                    DataGridViewComboBoxColumn combobox = (DataGridViewComboBoxColumn)dataGridColumn;
                    foreach (ComponentsXMLData.ComponentData component in componentsData.ComponentsList)
                    {
                        combobox.Items.Add(component.ComponentName);
                    }
                }
                else if (dataGridColumn.Name=="County1" || dataGridColumn.Name== "County2" || dataGridColumn.Name == "County3")
                {
                    DataGridViewComboBoxColumn combobox = (DataGridViewComboBoxColumn)dataGridColumn;
                    // The blank item goes first, so a county cell holding an empty value still
                    // matches an entry in the drop-down.
                    combobox.Items.Add("");
                    foreach (CountyData component in countyList)
                    {
                        combobox.Items.Add(component.Name);
                    }
                }
            }

            //Set Grey Colored Columns - with all readOnly columns
            foreach (DataGridViewColumn dataGridColumn in dataGridViewSheets.Columns)
            {
                // Greys every column marked ReadOnly at this point; a column made read-only later
                // keeps its normal background.
                if (dataGridColumn.ReadOnly)
                {
                    dataGridColumn.DefaultCellStyle.BackColor=Color.FromArgb(235,235,235);
                }
            }
            //Disable form controls
            DisableAllFormControls();
            // Everything is switched off first and then only the startup set is switched back on;
            // in the reverse order the second call would leave every control disabled.
            EnableDefaultFormControls();

            //Set Form Title
            this.Text=String.Format("SheetSet Organizer (Version {0}) - " + this.appSettings.MainWindowTitleBarText, Assembly.GetExecutingAssembly().GetName().Version);
 
    }

        /// <summary>
        /// Switches off every listed menu item, button, label and toolbar button, including Open
        /// and Exit, so the form accepts nothing until an enable helper runs; OpenToolBarButton is
        /// not in the list and keeps its designer state.
        /// </summary>
        private void DisableAllFormControls()
        {
          openToolStripMenuItem.Enabled = false;
          projectToolStripMenuItem.Enabled = false;
          closeToolStripMenuItem.Enabled = false;
          saveChangesToolStripMenuItem.Enabled = false;
          recentProjectsToolStripMenuItem.Enabled = false;
          exitToolStripMenuItem.Enabled = false; 
          createProjectIndexXMLToolStripMenuItem.Enabled = false; 
          createSheetIndexHTMLToolStripMenuItem.Enabled = false; 
          createProjectPDFToolStripMenuItem.Enabled = false;
          createRevisionSheetNDXhtmToolStripMenuItem.Enabled = false;
          createRevisionProjectpdfToolStripMenuItem.Enabled = false;
          createRevisionpdfToolStripMenuItem.Enabled = false;
          viewSheetIndexHTMLToolStripMenuItem.Enabled = false;
          viewProjectPDFDocumentToolStripMenuItem.Enabled = false;
          viewRevisionSheetNDXReportToolStripMenuItem.Enabled = false;
          viewRevisionPDFToolStripMenuItem.Enabled = false;
          viewRevisionProjectpdfDocumentToolStripMenuItem.Enabled = false;
          refreshToolStripMenuItem.Enabled = false;
          allSheetsToolStripMenuItem.Enabled = false;
          plotMissingFilesToolStripMenuItem.Enabled = false;
          allOutofDateSheetsToolStripMenuItem.Enabled = false;
          sheetsBySheetSetToolStripMenuItem.Enabled = false;
          importForeignSheetsToolStripMenuItem.Enabled = false;
          editForeignSheetsToolStripMenuItem.Enabled = false;
          allSheetsReportToolStripMenuItem.Enabled = false;
          missingPlotFileReportToolStripMenuItem.Enabled = false;
          outOfDatePlotFileReportToolStripMenuItem.Enabled = false;
          userSettingsToolStripMenuItem.Enabled = false;
          legendToolStripMenuItem.Enabled = false;
          aboutToolStripMenuItem.Enabled = false;
          editToolStripMenuItem.Enabled = false;
          reOrderSheetsToolStripMenuItem.Enabled = false;
          reNumberSheetsToolStripMenuItem.Enabled = false;
          addForeignSheetToolStripMenuItem.Enabled = false;
          markAsObsoleteToolStripMenuItem.Enabled = false;
          revisionsToolStripMenuItem.Enabled = false;
          plotSelectedSheetsToolStripMenuItem.Enabled = false;
          // The column selector is called with false here and with true in
          // EnableSheetDisplayControls, which keeps it in step with the other sheet-level
          // controls.
          DataGridViewColumnSelector(false);
          chboxShowObsolete.Enabled = false;
          lblSheetDisplayedTotal.Enabled = false;
          lblSheetsSelectedTotal.Enabled = false;
          btnSelectAllSheets.Enabled = false;
          btnDeselectAllSheets.Enabled = false;
          btnInvertSheetSelection.Enabled = false;
          btnSaveChanges.Enabled = false;          
          btnExit.Enabled = false;
          SaveToolBarButton.Enabled = false;
          PlotToolBarButton.Enabled = false;
          SheetNDXhtmToolBarButton.Enabled = false;
          ProjectIndexXmlToolBarButton.Enabled = false;
          ProjectPDFToolBarButton.Enabled = false;
          ForeignSheetsToolBarButton.Enabled = false;
          UnPlottedSheetsReportToolBarButton.Enabled = false;
        }

        /// <summary>
        /// Turns on only the commands that need no open project: open, project, exit, user
        /// settings, legend, about and the Exit button.
        /// </summary>
        private void EnableDefaultFormControls()
        {
          openToolStripMenuItem.Enabled = true;            
          projectToolStripMenuItem.Enabled = true;            
          exitToolStripMenuItem.Enabled = true;                        
          userSettingsToolStripMenuItem.Enabled = true;            
          legendToolStripMenuItem.Enabled = true;            
          aboutToolStripMenuItem.Enabled = true; 
          btnExit.Enabled = true; 
        }

        /// <summary>
        /// Turns on the commands that need an open project: close, the create and view index and
        /// PDF items, the plot and report items, foreign-sheet import and edit, and their toolbar
        /// buttons. Save, the revision create and view items and the sheet-level editing controls
        /// are left as they are.
        /// </summary>
        private void EnableProjectLoadedControls()
        {
          closeToolStripMenuItem.Enabled = true;
          createProjectIndexXMLToolStripMenuItem.Enabled = true;
          createSheetIndexHTMLToolStripMenuItem.Enabled = true;
          createProjectPDFToolStripMenuItem.Enabled = true;
          viewSheetIndexHTMLToolStripMenuItem.Enabled = true;
          viewProjectPDFDocumentToolStripMenuItem.Enabled = true;
          allSheetsToolStripMenuItem.Enabled = true;
          plotMissingFilesToolStripMenuItem.Enabled = true;
          allOutofDateSheetsToolStripMenuItem.Enabled = true;
          sheetsBySheetSetToolStripMenuItem.Enabled = true;
          importForeignSheetsToolStripMenuItem.Enabled = true;
          editForeignSheetsToolStripMenuItem.Enabled = true;
          allSheetsReportToolStripMenuItem.Enabled = true;
          missingPlotFileReportToolStripMenuItem.Enabled = true;
          outOfDatePlotFileReportToolStripMenuItem.Enabled = true;
          userSettingsToolStripMenuItem.Enabled = true;
          legendToolStripMenuItem.Enabled = true;
          aboutToolStripMenuItem.Enabled = true;
          SheetNDXhtmToolBarButton.Enabled = true;
          ProjectIndexXmlToolBarButton.Enabled = true;
          ProjectPDFToolBarButton.Enabled = true;
          ForeignSheetsToolBarButton.Enabled = true;
          UnPlottedSheetsReportToolBarButton.Enabled = true;
        }

        /// <summary>
        /// Reverses EnableProjectLoadedControls and also turns off saving, the revision create
        /// items and the revision PDF view item. The sheet-level controls handled by
        /// DisableSheetDisplayControls are left as they are.
        /// </summary>
        private void DisableProjectLoadedControls()
        {
          saveChangesToolStripMenuItem.Enabled = false;
          closeToolStripMenuItem.Enabled = false;
          createProjectIndexXMLToolStripMenuItem.Enabled = false;
          createSheetIndexHTMLToolStripMenuItem.Enabled = false;
          createProjectPDFToolStripMenuItem.Enabled = false;
          createRevisionSheetNDXhtmToolStripMenuItem.Enabled = false;
          createRevisionProjectpdfToolStripMenuItem.Enabled = false;
          createRevisionpdfToolStripMenuItem.Enabled = false;
          viewSheetIndexHTMLToolStripMenuItem.Enabled = false;
          viewProjectPDFDocumentToolStripMenuItem.Enabled = false;
          viewSheetIndexHTMLToolStripMenuItem.Enabled = false;
          viewProjectPDFDocumentToolStripMenuItem.Enabled = false;
          viewRevisionPDFToolStripMenuItem.Enabled = false;
          allSheetsToolStripMenuItem.Enabled = false;
          plotMissingFilesToolStripMenuItem.Enabled = false;
          allOutofDateSheetsToolStripMenuItem.Enabled = false;
          sheetsBySheetSetToolStripMenuItem.Enabled = false;
          importForeignSheetsToolStripMenuItem.Enabled = false;
          editForeignSheetsToolStripMenuItem.Enabled = false;
          allSheetsReportToolStripMenuItem.Enabled = false;
          missingPlotFileReportToolStripMenuItem.Enabled = false;
          outOfDatePlotFileReportToolStripMenuItem.Enabled = false;
          btnSaveChanges.Enabled = false;
          SaveToolBarButton.Enabled = false;
          SheetNDXhtmToolBarButton.Enabled = false;
          ProjectIndexXmlToolBarButton.Enabled = false;
          ProjectPDFToolBarButton.Enabled = false;
          ForeignSheetsToolBarButton.Enabled = false;
          UnPlottedSheetsReportToolBarButton.Enabled = false;
        }

        /// <summary>
        /// Bases every sheet-level command on whether the grid holds any row. With rows present it
        /// enables editing, reordering, renumbering, obsolete marking, revisions, plotting, the
        /// selection buttons, refresh and the column selector.
        /// </summary>
        private void EnableSheetDisplayControls()
        {
          // With zero rows the else branch calls DisableSheetDisplayControls, so no sheet-level
          // command can act on an empty grid.
          if (dataGridViewSheets.Rows.Count > 0)
          {
            editToolStripMenuItem.Enabled = true;
            reOrderSheetsToolStripMenuItem.Enabled = true;
            reNumberSheetsToolStripMenuItem.Enabled = true;
            markAsObsoleteToolStripMenuItem.Enabled = true;
            revisionsToolStripMenuItem.Enabled = true;
            plotSelectedSheetsToolStripMenuItem.Enabled = true;

            chboxShowObsolete.Enabled = true;
            lblSheetDisplayedTotal.Enabled = true;
            lblSheetsSelectedTotal.Enabled = true;
            btnSelectAllSheets.Enabled = true;
            btnDeselectAllSheets.Enabled = true;
            btnInvertSheetSelection.Enabled = true;
            
            // Refresh is switched as a sheet-level control, on only when the grid has rows.
            refreshToolStripMenuItem.Enabled = true;
            
            DataGridViewColumnSelector(true);

            PlotToolBarButton.Enabled = true;
          }
          else
          {
            // This also turns off addForeignSheetToolStripMenuItem, which the lines after the
            // if/else turn back on.
            DisableSheetDisplayControls();
          }
          //These toolstripbuttons are conditional always on
          //issue with being outside the dataGridViewSheets.Rows Count
          addForeignSheetToolStripMenuItem.Enabled = true;
          // Runs after either branch. With an empty grid, for example, DisableSheetDisplayControls
          // first sets addForeignSheetToolStripMenuItem to false, and then these two lines enable
          // it and the foreign sheets toolbar button, so a foreign sheet can still be added to a
          // project with no sheets.
          ForeignSheetsToolBarButton.Enabled = true;
        }

        /// <summary>
        /// Turns off the sheet-level controls, including adding a foreign sheet from the menu.
        /// ForeignSheetsToolBarButton is not touched here and keeps its current state.
        /// </summary>
        private void DisableSheetDisplayControls()
        {
          // Called with the same false argument as in DisableAllFormControls, so the column
          // selector is always off whenever the sheet-level controls are.
          this.DataGridViewColumnSelector(false);
          editToolStripMenuItem.Enabled = false;
          reOrderSheetsToolStripMenuItem.Enabled = false;
          reNumberSheetsToolStripMenuItem.Enabled = false;
          addForeignSheetToolStripMenuItem.Enabled = false;
          markAsObsoleteToolStripMenuItem.Enabled = false;
          revisionsToolStripMenuItem.Enabled = false;
          plotSelectedSheetsToolStripMenuItem.Enabled = false;
          chboxShowObsolete.Enabled = false;
          lblSheetDisplayedTotal.Enabled = false;
          lblSheetsSelectedTotal.Enabled = false;
          btnSelectAllSheets.Enabled = false;
          btnDeselectAllSheets.Enabled = false;
          btnInvertSheetSelection.Enabled = false; 
          // Refresh goes off with the rest of the sheet-level group, matching its use in
          // EnableSheetDisplayControls.
          refreshToolStripMenuItem.Enabled = false;          
          // Plotting from the toolbar stays off until EnableSheetDisplayControls finds rows in the
          // grid.
          PlotToolBarButton.Enabled = false;
        }
        #endregion
    }
}
