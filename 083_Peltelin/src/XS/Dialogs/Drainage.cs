/*
 * Drives a Windows Forms editor for drainage pipe runs whose data lives in App.XsDataSet, a
 * DataSet that ClearTables rebuilds from schema and that the File menu reads from or writes to
 * XML. Selecting a run in listBoxPipeRuns fills the tabs through ChangeDrainageRun. That method
 * also collects matching structure and summary-sheet row IDs into ArrayLists, which the
 * Previous/Next buttons walk with one-based indexes. Drawing actions go through App.SendMessage as
 * command strings, often carrying XML built here, and pick results come back through
 * Messenger_MessageReceivedEvent to fill text boxes. An edit made outside a list selection
 * disables the run list and New button until Save, Cancel or Delete enables them again.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using System.Xml;
using System.Data;
using System.Collections;
using System.Globalization;
using Peltelin.Helpers;
using Peltelin.XS.Methods;
using Peltelin.XS.Methods.Drainage;


namespace Peltelin.XS.Dialogs
{
	/// <summary>
	/// Keeps the selected run's ID in DrainageRunIDs, which must stay aligned index for index with
	/// listBoxPipeRuns.Items, because every run lookup here uses the list box SelectedIndex as the
	/// index into that ArrayList.
	/// </summary>
	internal class Drainage : System.Windows.Forms.Form
	{
		#region Private Variables
		
		internal Application App;					// Point back to the main application.
		/// <summary>
		/// When false, Drainage_Closing returns without cancelling the close, so the form closes
		/// right after any save prompt instead of handing shutdown to the host.
		/// </summary>
		internal bool ConnectToMS = true;			// Set if connected to an instance of Microstation.
		/// <summary>
		/// Read by Drainage_Closing. While false, a close request is cancelled and shutdown is
		/// handed to the host. Messenger_MessageReceivedEvent sets it true before calling Close, so
		/// that second pass skips every prompt.
		/// </summary>
		internal bool AllowClose = false;			// Flag indicates that it is OK to close the form
		/// <summary>
		/// The default "Untitled" normally names no file on disk, so File.Exists fails and the save
		/// paths open a Save dialog with this name filled in.
		/// </summary>
		internal string CurrentFilename = "Untitled";		// path and file name for the current data file.
		/// <summary>
		/// Also gives the export dialog its starting folder. Once it names an existing file, later
		/// exports skip the file dialog and reuse this path.
		/// </summary>
		internal string DLBFilename = "Untitled";		// path and file name for the DLBPlot data file.
		
		/// <summary>
		/// Zero means nothing selected and 1 is the first entry. Drainage_Load replaces the -1 with
		/// 0. Valid values are 1 to Structure1IDs.Count, and that range is checked before each use.
		/// </summary>
		private int Structure1Index = -1;			// Index (one-based) to the current row in the Structure1IDs array.
		/// <summary>
		/// Same one-based rule as Structure1Index, checked against Structure2IDs.Count.
		/// </summary>
		private int Structure2Index = -1;			// Index (one-based) to the current row in the Structure2IDs array.
		/// <summary>
		/// Same one-based rule, checked against PipeInfoIDs.Count.
		/// </summary>
		private int PipeInfoIndex = -1;			// Index (one-based) to the current row in the PipeInfoIDs array.
		private string DrainageTitleRoot = "ERS - Drainage Report";	// Main title for this form.
		/// <summary>
		/// Filter strings are description|pattern pairs; FilterIndex 1 picks the first pair, the
		/// English type.
		/// </summary>
		private string DLBFileExtOptions = "DLBPlot file - English (*.dle)|*.dle|DLBPlot file - Metric (*.dlm)|*.dlm|All files (*.*)|*.*"; // DLBPlot file type choices.
		private string FileExtOptions = "ERS - Drainage (*.xml)|*.xml|All files (*.*)|*.*"; // master file type choices.

		/// <summary>
		/// Kept as strings because they go straight into XML attributes. Each stays "1" if its
		/// configuration read in Drainage_Load is never reached.
		/// </summary>
		private string DrainageLineColor = "1";		// Color of the Drainage Line element.
		private string DrainageLineWeight = "1";		// Weight of the Drainage Line element.
		private string Structure1Color = "1";		// Color of the Structure 1 element.
		private string Structure1Weight = "1";		// Weight of the Structure 1 element.
		private string Structure2Color = "1";		// Color of the Structure 2 element.
		private string Structure2Weight = "1";		// Weight of the Structure 2 element.
		
		internal Application.ReferenceElement DrainageLine;	// Information about the DrainageLine element.
		internal Application.ReferenceElement Structure1Label;// Information about the Structure 1 element.
		internal Application.ReferenceElement Structure2Label;// Information about the Structure 2 element.
		
		internal Peltelin.XS.Methods.XsDataSetMethods DataSetMethods;				// Operations to work with XS DataSet.
		internal Peltelin.XS.Methods.Drainage.DrainageOperations DrainageMethods;	// Operations to work with XS Drainage DataSet.
		/// <summary>
		/// Set true by the New, Delete and Save buttons. Cleared after a successful file write or
		/// when the data is replaced. The File menu and closing paths ask about saving only while
		/// it is true.
		/// </summary>
		internal bool SaveChangesFlag;						// Flag used to prompt for save changes message.

		private System.Collections.ArrayList PipeTypeList;		// Array of pipe types.
		/// <summary>
		/// Run IDs as strings in list box order; RowFilter lookups embed them as quoted text.
		/// </summary>
		private System.Collections.ArrayList DrainageRunIDs;		// Index of PipeRuns IDs.
		/// <summary>
		/// Filled by ChangeDrainageRun with IDs of DrainageStructures rows of DrawingType
		/// SummarySheet whose TextValue equals either structure number.
		/// </summary>
		private System.Collections.ArrayList PipeInfoIDs;			// Index of DrainageStructure IDs for Summary Sheets.
		private System.Collections.ArrayList Structure1IDs;		// Index of DrainageStructure IDs for Structure 1's.
		private System.Collections.ArrayList Structure2IDs;		// Index of DrainageStructure IDs for Structure 2's.
		/// <summary>
		/// Guards the one-time window handshake in Drainage_Activated, which runs on every
		/// activation.
		/// </summary>
		private bool FormInitialized = false;			// Flag used for one-time initialization logic
		/// <summary>
		/// True only while listBoxPipeRuns_SelectedIndexChanged reloads the controls. The change
		/// handlers use it to tell fills made by code from user edits.
		/// </summary>
		private bool ListBoxChange = false;			// Flag indicates the change came from a selection change.
		/// <summary>
		/// Configuration value read once in Drainage_Load. It is restored into txtFINNo whenever
		/// the controls are cleared.
		/// </summary>
		private string Peltelin_Fin = "";
		
		/// <summary>
		/// Recreated on each menu click and handed to App as its modal form.
		/// </summary>
		private XsRatioDialog SetRatioDialog;			// Dialog to set the Horizontal/Vertical ratio.
		private SearchAreaBufferDialog SearchBufferDialog;	// Dialog to set the search area buffer for locating cross-sections.
		private AboutDialog DlgAboutDialog;			// The About dialog box.
		
		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuItem5;
		private System.Windows.Forms.OpenFileDialog openFileDialog;
		private System.Windows.Forms.SaveFileDialog saveFileDialog;
		private System.Windows.Forms.MenuItem menuItem14;
		private System.Windows.Forms.MenuItem menuItem15;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuFileNew;
		private System.Windows.Forms.MenuItem mnuFileOpen;
		private System.Windows.Forms.MenuItem mnuFileClose;
		private System.Windows.Forms.MenuItem mnuFileSave;
		private System.Windows.Forms.MenuItem mnuFileSaveAs;
		private System.Windows.Forms.MenuItem mnuHelp;
		private System.Windows.Forms.MenuItem mnuHelpContents;
		private System.Windows.Forms.MenuItem mnuHelpAbout;
		private System.Windows.Forms.MenuItem mnuFileDLBPlotEnglish;
		private System.Windows.Forms.MenuItem mnuFileDLBPlotMetric;
		private System.Windows.Forms.MenuItem mnuFileExit;
		private System.Windows.Forms.StatusBar statusBar;
		private System.Windows.Forms.StatusBarPanel statusBarPanelMsg;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.TextBox txtLength;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.ListBox listBoxPipeRuns;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label label12;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.ComboBox cboSize;
		private System.Windows.Forms.TextBox txtStructureNo1;
		private System.Windows.Forms.TextBox txtTop1;
		private System.Windows.Forms.TextBox txtFlowLine1;
		private System.Windows.Forms.TextBox txtBottom1;
		private System.Windows.Forms.TextBox txtTop2;
		private System.Windows.Forms.TextBox txtFlowLine2;
		private System.Windows.Forms.TextBox txtBottom2;
		private System.Windows.Forms.TextBox txtStructureNo2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label14;
		private System.Windows.Forms.Label label15;
		private System.Windows.Forms.Label label17;
		private System.Windows.Forms.Label label19;
		private System.Windows.Forms.Label label21;
		private System.Windows.Forms.Button btnNextSummary;
		private System.Windows.Forms.Button btnPreviousSummary;
		private System.Windows.Forms.Button btnNextStruct1;
		private System.Windows.Forms.Button btnPreviousStruct1;
		private System.Windows.Forms.Button btnNextStruct2;
		private System.Windows.Forms.Button btnPreviousStruct2;
		private System.Windows.Forms.Panel panelSave;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.MenuItem menuItem6;
		private System.Windows.Forms.Label lblSummaryCount;
		private System.Windows.Forms.Label lblStructure1Count;
		private System.Windows.Forms.Label lblStructure2Count;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.Label label20;
		private System.Windows.Forms.TextBox txtFINNo;
		private System.Windows.Forms.TextBox txtPlotLabel;
		private System.Windows.Forms.Label label26;
		private System.Windows.Forms.TabPage tabPage2;
		private System.Windows.Forms.TabPage tabPage4;
		private System.Windows.Forms.CheckBox chkZoomToPipe;
		private System.Windows.Forms.ComboBox cboType;
		private System.Windows.Forms.TabPage tabPage3;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Button btnNew;
		private System.Windows.Forms.Button btnDelete;
		private System.Windows.Forms.MenuItem mnuFileGenerateStructureIndex;
		private System.Windows.Forms.MenuItem mnuFileGeneratePiperunIndex;
		private System.Windows.Forms.MenuItem mnuFileExportToDLB;
		private System.Windows.Forms.Button btnCopyStruct1Text;
		private System.Windows.Forms.Button btnCopyStruct1Top;
		private System.Windows.Forms.Button btnCopyStruct1FL;
		private System.Windows.Forms.Button btnCopyStruct1Bottom;
		private System.Windows.Forms.Button btnMeasureStruct1Bottom;
		private System.Windows.Forms.Button btnCopyStrunct2Text;
		private System.Windows.Forms.Button btnCopyStruct2Top;
		private System.Windows.Forms.Button btnCopyStruct2FL;
		private System.Windows.Forms.Button btnCopyStruct2Bottom;
		private System.Windows.Forms.Button btnMeasureStruct2Bottom;
		private System.Windows.Forms.Button btnCopyLengthText;
		private System.Windows.Forms.MenuItem mnuSettings;
		private System.Windows.Forms.MenuItem mnuSettingsSearchAreaBuffer;
		private System.Windows.Forms.MenuItem mnuRatio;
		private System.ComponentModel.IContainer components;
		#endregion

	    #region Methods

		/// <summary>
		/// Only stores the application and builds the controls. Lists, tables and settings are
		/// created later in Drainage_Load, so nothing that uses them may run before the Load event.
		/// </summary>
		internal Drainage(Application app)
		{
			this.App = app;
			InitializeComponent();
		}

		/// <summary>
		/// The designer container owns mainMenu, which was created with it; the base call releases
		/// the form's controls.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing )	{
				if( null != components ) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Designer code. Every event handler of this form is wired in here, so renaming a handler
		/// means changing its subscription here too.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Drainage));
			this.mainMenu = new System.Windows.Forms.MainMenu(this.components);
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuFileNew = new System.Windows.Forms.MenuItem();
			this.mnuFileOpen = new System.Windows.Forms.MenuItem();
			this.mnuFileClose = new System.Windows.Forms.MenuItem();
			this.mnuFileSave = new System.Windows.Forms.MenuItem();
			this.mnuFileSaveAs = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.mnuFileExportToDLB = new System.Windows.Forms.MenuItem();
			this.mnuFileDLBPlotEnglish = new System.Windows.Forms.MenuItem();
			this.mnuFileDLBPlotMetric = new System.Windows.Forms.MenuItem();
			this.menuItem15 = new System.Windows.Forms.MenuItem();
			this.mnuFileGeneratePiperunIndex = new System.Windows.Forms.MenuItem();
			this.mnuFileGenerateStructureIndex = new System.Windows.Forms.MenuItem();
			this.menuItem14 = new System.Windows.Forms.MenuItem();
			this.mnuFileExit = new System.Windows.Forms.MenuItem();
			this.mnuSettings = new System.Windows.Forms.MenuItem();
			this.mnuSettingsSearchAreaBuffer = new System.Windows.Forms.MenuItem();
			this.mnuRatio = new System.Windows.Forms.MenuItem();
			this.mnuHelp = new System.Windows.Forms.MenuItem();
			this.mnuHelpContents = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.mnuHelpAbout = new System.Windows.Forms.MenuItem();
			this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
			this.statusBar = new System.Windows.Forms.StatusBar();
			this.statusBarPanelMsg = new System.Windows.Forms.StatusBarPanel();
			this.listBoxPipeRuns = new System.Windows.Forms.ListBox();
			this.cboType = new System.Windows.Forms.ComboBox();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.txtLength = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.label9 = new System.Windows.Forms.Label();
			this.txtStructureNo1 = new System.Windows.Forms.TextBox();
			this.label11 = new System.Windows.Forms.Label();
			this.label12 = new System.Windows.Forms.Label();
			this.label13 = new System.Windows.Forms.Label();
			this.txtTop1 = new System.Windows.Forms.TextBox();
			this.txtFlowLine1 = new System.Windows.Forms.TextBox();
			this.txtBottom1 = new System.Windows.Forms.TextBox();
			this.cboSize = new System.Windows.Forms.ComboBox();
			this.btnNextSummary = new System.Windows.Forms.Button();
			this.btnPreviousSummary = new System.Windows.Forms.Button();
			this.lblSummaryCount = new System.Windows.Forms.Label();
			this.label21 = new System.Windows.Forms.Label();
			this.btnNextStruct1 = new System.Windows.Forms.Button();
			this.btnPreviousStruct1 = new System.Windows.Forms.Button();
			this.lblStructure1Count = new System.Windows.Forms.Label();
			this.label17 = new System.Windows.Forms.Label();
			this.btnNextStruct2 = new System.Windows.Forms.Button();
			this.btnPreviousStruct2 = new System.Windows.Forms.Button();
			this.lblStructure2Count = new System.Windows.Forms.Label();
			this.label19 = new System.Windows.Forms.Label();
			this.txtTop2 = new System.Windows.Forms.TextBox();
			this.txtFlowLine2 = new System.Windows.Forms.TextBox();
			this.txtBottom2 = new System.Windows.Forms.TextBox();
			this.txtStructureNo2 = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label14 = new System.Windows.Forms.Label();
			this.label15 = new System.Windows.Forms.Label();
			this.panelSave = new System.Windows.Forms.Panel();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnSave = new System.Windows.Forms.Button();
			this.chkZoomToPipe = new System.Windows.Forms.CheckBox();
			this.btnNew = new System.Windows.Forms.Button();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.txtFINNo = new System.Windows.Forms.TextBox();
			this.txtPlotLabel = new System.Windows.Forms.TextBox();
			this.label26 = new System.Windows.Forms.Label();
			this.label20 = new System.Windows.Forms.Label();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.btnMeasureStruct1Bottom = new System.Windows.Forms.Button();
			this.btnCopyStruct1Bottom = new System.Windows.Forms.Button();
			this.btnCopyStruct1FL = new System.Windows.Forms.Button();
			this.btnCopyStruct1Top = new System.Windows.Forms.Button();
			this.btnCopyStruct1Text = new System.Windows.Forms.Button();
			this.label6 = new System.Windows.Forms.Label();
			this.tabPage3 = new System.Windows.Forms.TabPage();
			this.btnMeasureStruct2Bottom = new System.Windows.Forms.Button();
			this.btnCopyStruct2Bottom = new System.Windows.Forms.Button();
			this.btnCopyStruct2FL = new System.Windows.Forms.Button();
			this.btnCopyStruct2Top = new System.Windows.Forms.Button();
			this.btnCopyStrunct2Text = new System.Windows.Forms.Button();
			this.label8 = new System.Windows.Forms.Label();
			this.tabPage4 = new System.Windows.Forms.TabPage();
			this.btnCopyLengthText = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanelMsg)).BeginInit();
			this.panelSave.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.tabPage3.SuspendLayout();
			this.tabPage4.SuspendLayout();
			this.SuspendLayout();
			// 
			// mainMenu
			// 
			this.mainMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuFile,
				this.mnuSettings,
				this.mnuRatio,
				this.mnuHelp});
			// 
			// mnuFile
			// 
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuFileNew,
				this.mnuFileOpen,
				this.mnuFileClose,
				this.mnuFileSave,
				this.mnuFileSaveAs,
				this.menuItem6,
				this.mnuFileExportToDLB,
				this.mnuFileDLBPlotEnglish,
				this.mnuFileDLBPlotMetric,
				this.menuItem15,
				this.mnuFileGeneratePiperunIndex,
				this.mnuFileGenerateStructureIndex,
				this.menuItem14,
				this.mnuFileExit});
			this.mnuFile.Text = "&File";
			// 
			// mnuFileNew
			// 
			this.mnuFileNew.Index = 0;
			this.mnuFileNew.Text = "&New...";
			this.mnuFileNew.Click += new System.EventHandler(this.mnuFileNew_Click);
			// 
			// mnuFileOpen
			// 
			this.mnuFileOpen.Index = 1;
			this.mnuFileOpen.Text = "&Open";
			this.mnuFileOpen.Click += new System.EventHandler(this.mnuFileOpen_Click);
			// 
			// mnuFileClose
			// 
			this.mnuFileClose.Index = 2;
			this.mnuFileClose.Text = "&Close";
			this.mnuFileClose.Click += new System.EventHandler(this.mnuFileClose_Click);
			// 
			// mnuFileSave
			// 
			this.mnuFileSave.Index = 3;
			this.mnuFileSave.Text = "&Save";
			this.mnuFileSave.Click += new System.EventHandler(this.mnuFileSave_Click);
			// 
			// mnuFileSaveAs
			// 
			this.mnuFileSaveAs.Index = 4;
			this.mnuFileSaveAs.Text = "Save &As...";
			this.mnuFileSaveAs.Click += new System.EventHandler(this.mnuFileSaveAs_Click);
			// 
			// menuItem6
			// 
			this.menuItem6.Index = 5;
			this.menuItem6.Text = "-";
			// 
			// mnuFileExportToDLB
			// 
			this.mnuFileExportToDLB.Index = 6;
			this.mnuFileExportToDLB.Text = "Ex&port to DLB";
			this.mnuFileExportToDLB.Click += new System.EventHandler(this.mnuFileExportToDLB_Click);
			// 
			// mnuFileDLBPlotEnglish
			// 
			this.mnuFileDLBPlotEnglish.Index = 7;
			this.mnuFileDLBPlotEnglish.Text = "Run DLBPlot - &English";
			this.mnuFileDLBPlotEnglish.Click += new System.EventHandler(this.mnuFileDLBPlotEnglish_Click);
			// 
			// mnuFileDLBPlotMetric
			// 
			this.mnuFileDLBPlotMetric.Index = 8;
			this.mnuFileDLBPlotMetric.Text = "Run DLBPlot - &Metric";
			this.mnuFileDLBPlotMetric.Click += new System.EventHandler(this.mnuFileDLBPlotMetric_Click);
			// 
			// menuItem15
			// 
			this.menuItem15.Index = 9;
			this.menuItem15.Text = "-";
			// 
			// mnuFileGeneratePiperunIndex
			// 
			this.mnuFileGeneratePiperunIndex.Index = 10;
			this.mnuFileGeneratePiperunIndex.Text = "Generate Plan View Index";
			this.mnuFileGeneratePiperunIndex.Click += new System.EventHandler(this.mnuFileGeneratePiperunIndex_Click);
			// 
			// mnuFileGenerateStructureIndex
			// 
			this.mnuFileGenerateStructureIndex.Index = 11;
			this.mnuFileGenerateStructureIndex.Text = "&Generate Drainage Index";
			this.mnuFileGenerateStructureIndex.Click += new System.EventHandler(this.mnuFileGenerateStructureIndex_Click);
			// 
			// menuItem14
			// 
			this.menuItem14.Index = 12;
			this.menuItem14.Text = "-";
			// 
			// mnuFileExit
			// 
			this.mnuFileExit.Index = 13;
			this.mnuFileExit.Text = "E&xit";
			this.mnuFileExit.Click += new System.EventHandler(this.mnuFileExit_Click);
			// 
			// mnuSettings
			// 
			this.mnuSettings.Index = 1;
			this.mnuSettings.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuSettingsSearchAreaBuffer});
			this.mnuSettings.Text = "&Settings";
			// 
			// mnuSettingsSearchAreaBuffer
			// 
			this.mnuSettingsSearchAreaBuffer.Index = 0;
			this.mnuSettingsSearchAreaBuffer.Text = "&XS Search Area Buffer";
			this.mnuSettingsSearchAreaBuffer.Click += new System.EventHandler(this.mnuSettingsSearchAreaBuffer_Click);
			// 
			// mnuRatio
			// 
			this.mnuRatio.Index = 2;
			this.mnuRatio.Text = "Horizontal/Vertical Ratio 1:1";
			this.mnuRatio.Click += new System.EventHandler(this.mnuRatio_Click);
			// 
			// mnuHelp
			// 
			this.mnuHelp.Index = 3;
			this.mnuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuHelpContents,
				this.menuItem5,
				this.mnuHelpAbout});
			this.mnuHelp.Text = "&Help";
			// 
			// mnuHelpContents
			// 
			this.mnuHelpContents.Index = 0;
			this.mnuHelpContents.Text = "&Contents";
			this.mnuHelpContents.Click += new System.EventHandler(this.mnuHelpContents_Click);
			// 
			// menuItem5
			// 
			this.menuItem5.Index = 1;
			this.menuItem5.Text = "-";
			// 
			// mnuHelpAbout
			// 
			this.mnuHelpAbout.Index = 2;
			this.mnuHelpAbout.Text = "&About";
			this.mnuHelpAbout.Click += new System.EventHandler(this.mnuHelpAbout_Click);
			// 
			// statusBar
			// 
			this.statusBar.Location = new System.Drawing.Point(0, 195);
			this.statusBar.Name = "statusBar";
			this.statusBar.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
				this.statusBarPanelMsg});
			this.statusBar.ShowPanels = true;
			this.statusBar.Size = new System.Drawing.Size(418, 22);
			this.statusBar.SizingGrip = false;
			this.statusBar.TabIndex = 0;
			// 
			// statusBarPanelMsg
			// 
			this.statusBarPanelMsg.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.statusBarPanelMsg.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None;
			this.statusBarPanelMsg.Name = "statusBarPanelMsg";
			this.statusBarPanelMsg.Text = "Verify Structure Information";
			this.statusBarPanelMsg.Width = 418;
			// 
			// listBoxPipeRuns
			// 
			this.listBoxPipeRuns.HorizontalScrollbar = true;
			this.listBoxPipeRuns.Location = new System.Drawing.Point(6, 20);
			this.listBoxPipeRuns.Name = "listBoxPipeRuns";
			this.listBoxPipeRuns.Size = new System.Drawing.Size(116, 186);
			this.listBoxPipeRuns.TabIndex = 0;
			this.listBoxPipeRuns.SelectedIndexChanged += new System.EventHandler(this.listBoxPipeRuns_SelectedIndexChanged);
			// 
			// cboType
			// 
			this.cboType.Location = new System.Drawing.Point(68, 36);
			this.cboType.Name = "cboType";
			this.cboType.Size = new System.Drawing.Size(156, 21);
			this.cboType.TabIndex = 16;
			this.cboType.SelectedIndexChanged += new System.EventHandler(this.cboPipeType_SelectedIndexChanged);
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(12, 38);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(50, 18);
			this.label3.TabIndex = 8;
			this.label3.Text = "Type";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(12, 68);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(50, 18);
			this.label4.TabIndex = 10;
			this.label4.Text = "Size";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtLength
			// 
			this.txtLength.Location = new System.Drawing.Point(68, 96);
			this.txtLength.Name = "txtLength";
			this.txtLength.Size = new System.Drawing.Size(74, 20);
			this.txtLength.TabIndex = 18;
			this.txtLength.TextChanged += new System.EventHandler(this.txtLength_TextChanged);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(12, 98);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(50, 18);
			this.label5.TabIndex = 12;
			this.label5.Text = "Length";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(6, 6);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(108, 18);
			this.label7.TabIndex = 15;
			this.label7.Text = "Pipe Runs";
			// 
			// label9
			// 
			this.label9.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label9.Location = new System.Drawing.Point(70, 24);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(96, 18);
			this.label9.TabIndex = 18;
			this.label9.Text = "Structure Number";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtStructureNo1
			// 
			this.txtStructureNo1.Location = new System.Drawing.Point(170, 22);
			this.txtStructureNo1.Name = "txtStructureNo1";
			this.txtStructureNo1.Size = new System.Drawing.Size(50, 20);
			this.txtStructureNo1.TabIndex = 4;
			this.txtStructureNo1.TextChanged += new System.EventHandler(this.txtStructureNo1_TextChanged);
			// 
			// label11
			// 
			this.label11.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label11.Location = new System.Drawing.Point(108, 58);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(58, 18);
			this.label11.TabIndex = 21;
			this.label11.Text = "Top";
			this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label12
			// 
			this.label12.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label12.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label12.Location = new System.Drawing.Point(108, 84);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(58, 18);
			this.label12.TabIndex = 22;
			this.label12.Text = "Flow Line";
			this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label13
			// 
			this.label13.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label13.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label13.Location = new System.Drawing.Point(108, 110);
			this.label13.Name = "label13";
			this.label13.Size = new System.Drawing.Size(58, 18);
			this.label13.TabIndex = 23;
			this.label13.Text = "Bottom";
			this.label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtTop1
			// 
			this.txtTop1.Location = new System.Drawing.Point(170, 56);
			this.txtTop1.Name = "txtTop1";
			this.txtTop1.Size = new System.Drawing.Size(50, 20);
			this.txtTop1.TabIndex = 5;
			this.txtTop1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtTop1.TextChanged += new System.EventHandler(this.txtTop1_TextChanged);
			// 
			// txtFlowLine1
			// 
			this.txtFlowLine1.Location = new System.Drawing.Point(170, 82);
			this.txtFlowLine1.Name = "txtFlowLine1";
			this.txtFlowLine1.Size = new System.Drawing.Size(50, 20);
			this.txtFlowLine1.TabIndex = 6;
			this.txtFlowLine1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtFlowLine1.TextChanged += new System.EventHandler(this.txtFlowLine1_TextChanged);
			// 
			// txtBottom1
			// 
			this.txtBottom1.Location = new System.Drawing.Point(170, 108);
			this.txtBottom1.Name = "txtBottom1";
			this.txtBottom1.Size = new System.Drawing.Size(50, 20);
			this.txtBottom1.TabIndex = 7;
			this.txtBottom1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtBottom1.TextChanged += new System.EventHandler(this.txtBottom1_TextChanged);
			// 
			// cboSize
			// 
			this.cboSize.Location = new System.Drawing.Point(68, 66);
			this.cboSize.Name = "cboSize";
			this.cboSize.Size = new System.Drawing.Size(74, 21);
			this.cboSize.TabIndex = 17;
			this.cboSize.SelectedIndexChanged += new System.EventHandler(this.cboSize_SelectedIndexChanged);
			// 
			// btnNextSummary
			// 
			this.btnNextSummary.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnNextSummary.Image = ((System.Drawing.Image)(resources.GetObject("btnNextSummary.Image")));
			this.btnNextSummary.Location = new System.Drawing.Point(249, 160);
			this.btnNextSummary.Name = "btnNextSummary";
			this.btnNextSummary.Size = new System.Drawing.Size(23, 20);
			this.btnNextSummary.TabIndex = 20;
			this.btnNextSummary.Click += new System.EventHandler(this.btnNextSummary_Click);
			// 
			// btnPreviousSummary
			// 
			this.btnPreviousSummary.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnPreviousSummary.Image = ((System.Drawing.Image)(resources.GetObject("btnPreviousSummary.Image")));
			this.btnPreviousSummary.Location = new System.Drawing.Point(6, 160);
			this.btnPreviousSummary.Name = "btnPreviousSummary";
			this.btnPreviousSummary.Size = new System.Drawing.Size(23, 20);
			this.btnPreviousSummary.TabIndex = 19;
			this.btnPreviousSummary.Click += new System.EventHandler(this.btnPreviousSummary_Click);
			// 
			// lblSummaryCount
			// 
			this.lblSummaryCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblSummaryCount.Location = new System.Drawing.Point(30, 160);
			this.lblSummaryCount.Name = "lblSummaryCount";
			this.lblSummaryCount.Size = new System.Drawing.Size(218, 21);
			this.lblSummaryCount.TabIndex = 93;
			this.lblSummaryCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// label21
			// 
			this.label21.Location = new System.Drawing.Point(37, 146);
			this.label21.Name = "label21";
			this.label21.Size = new System.Drawing.Size(218, 14);
			this.label21.TabIndex = 92;
			this.label21.Text = "Summary Instance";
			this.label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// btnNextStruct1
			// 
			this.btnNextStruct1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnNextStruct1.Image = ((System.Drawing.Image)(resources.GetObject("btnNextStruct1.Image")));
			this.btnNextStruct1.Location = new System.Drawing.Point(249, 160);
			this.btnNextStruct1.Name = "btnNextStruct1";
			this.btnNextStruct1.Size = new System.Drawing.Size(23, 20);
			this.btnNextStruct1.TabIndex = 9;
			this.btnNextStruct1.Click += new System.EventHandler(this.btnNextStruct1_Click);
			// 
			// btnPreviousStruct1
			// 
			this.btnPreviousStruct1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnPreviousStruct1.Image = ((System.Drawing.Image)(resources.GetObject("btnPreviousStruct1.Image")));
			this.btnPreviousStruct1.Location = new System.Drawing.Point(6, 160);
			this.btnPreviousStruct1.Name = "btnPreviousStruct1";
			this.btnPreviousStruct1.Size = new System.Drawing.Size(23, 20);
			this.btnPreviousStruct1.TabIndex = 8;
			this.btnPreviousStruct1.Click += new System.EventHandler(this.btnPreviousStruct1_Click);
			// 
			// lblStructure1Count
			// 
			this.lblStructure1Count.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblStructure1Count.Location = new System.Drawing.Point(30, 160);
			this.lblStructure1Count.Name = "lblStructure1Count";
			this.lblStructure1Count.Size = new System.Drawing.Size(218, 21);
			this.lblStructure1Count.TabIndex = 93;
			this.lblStructure1Count.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// label17
			// 
			this.label17.Location = new System.Drawing.Point(30, 146);
			this.label17.Name = "label17";
			this.label17.Size = new System.Drawing.Size(218, 14);
			this.label17.TabIndex = 92;
			this.label17.Text = "Cross Section";
			this.label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// btnNextStruct2
			// 
			this.btnNextStruct2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnNextStruct2.Image = ((System.Drawing.Image)(resources.GetObject("btnNextStruct2.Image")));
			this.btnNextStruct2.Location = new System.Drawing.Point(249, 160);
			this.btnNextStruct2.Name = "btnNextStruct2";
			this.btnNextStruct2.Size = new System.Drawing.Size(23, 20);
			this.btnNextStruct2.TabIndex = 15;
			this.btnNextStruct2.Click += new System.EventHandler(this.btnNextStruct2_Click);
			// 
			// btnPreviousStruct2
			// 
			this.btnPreviousStruct2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnPreviousStruct2.Image = ((System.Drawing.Image)(resources.GetObject("btnPreviousStruct2.Image")));
			this.btnPreviousStruct2.Location = new System.Drawing.Point(6, 160);
			this.btnPreviousStruct2.Name = "btnPreviousStruct2";
			this.btnPreviousStruct2.Size = new System.Drawing.Size(23, 20);
			this.btnPreviousStruct2.TabIndex = 14;
			this.btnPreviousStruct2.Click += new System.EventHandler(this.btnPreviousStruct2_Click);
			// 
			// lblStructure2Count
			// 
			this.lblStructure2Count.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblStructure2Count.Location = new System.Drawing.Point(30, 160);
			this.lblStructure2Count.Name = "lblStructure2Count";
			this.lblStructure2Count.Size = new System.Drawing.Size(218, 21);
			this.lblStructure2Count.TabIndex = 93;
			this.lblStructure2Count.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// label19
			// 
			this.label19.Location = new System.Drawing.Point(30, 146);
			this.label19.Name = "label19";
			this.label19.Size = new System.Drawing.Size(218, 14);
			this.label19.TabIndex = 92;
			this.label19.Text = "Cross Section";
			this.label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// txtTop2
			// 
			this.txtTop2.Location = new System.Drawing.Point(170, 56);
			this.txtTop2.Name = "txtTop2";
			this.txtTop2.Size = new System.Drawing.Size(50, 20);
			this.txtTop2.TabIndex = 11;
			this.txtTop2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtTop2.TextChanged += new System.EventHandler(this.txtTop2_TextChanged);
			// 
			// txtFlowLine2
			// 
			this.txtFlowLine2.Location = new System.Drawing.Point(170, 82);
			this.txtFlowLine2.Name = "txtFlowLine2";
			this.txtFlowLine2.Size = new System.Drawing.Size(50, 20);
			this.txtFlowLine2.TabIndex = 12;
			this.txtFlowLine2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtFlowLine2.TextChanged += new System.EventHandler(this.txtFlowLine2_TextChanged);
			// 
			// txtBottom2
			// 
			this.txtBottom2.Location = new System.Drawing.Point(170, 108);
			this.txtBottom2.Name = "txtBottom2";
			this.txtBottom2.Size = new System.Drawing.Size(50, 20);
			this.txtBottom2.TabIndex = 13;
			this.txtBottom2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtBottom2.TextChanged += new System.EventHandler(this.txtBottom2_TextChanged);
			// 
			// txtStructureNo2
			// 
			this.txtStructureNo2.Location = new System.Drawing.Point(170, 22);
			this.txtStructureNo2.Name = "txtStructureNo2";
			this.txtStructureNo2.Size = new System.Drawing.Size(50, 20);
			this.txtStructureNo2.TabIndex = 10;
			this.txtStructureNo2.TextChanged += new System.EventHandler(this.txtStructureNo2_TextChanged);
			// 
			// label1
			// 
			this.label1.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label1.Location = new System.Drawing.Point(108, 58);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(58, 18);
			this.label1.TabIndex = 21;
			this.label1.Text = "Top";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label2
			// 
			this.label2.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label2.Location = new System.Drawing.Point(108, 84);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(58, 18);
			this.label2.TabIndex = 22;
			this.label2.Text = "Flow Line";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label14
			// 
			this.label14.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label14.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label14.Location = new System.Drawing.Point(108, 110);
			this.label14.Name = "label14";
			this.label14.Size = new System.Drawing.Size(58, 18);
			this.label14.TabIndex = 23;
			this.label14.Text = "Bottom";
			this.label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label15
			// 
			this.label15.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label15.Location = new System.Drawing.Point(70, 24);
			this.label15.Name = "label15";
			this.label15.Size = new System.Drawing.Size(96, 18);
			this.label15.TabIndex = 18;
			this.label15.Text = "Structure Number";
			this.label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// panelSave
			// 
			this.panelSave.BackColor = System.Drawing.Color.LightSteelBlue;
			this.panelSave.Controls.Add(this.btnDelete);
			this.panelSave.Controls.Add(this.btnCancel);
			this.panelSave.Controls.Add(this.btnSave);
			this.panelSave.Controls.Add(this.chkZoomToPipe);
			this.panelSave.Controls.Add(this.btnNew);
			this.panelSave.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panelSave.Location = new System.Drawing.Point(0, 168);
			this.panelSave.Name = "panelSave";
			this.panelSave.Size = new System.Drawing.Size(418, 27);
			this.panelSave.TabIndex = 34;
			// 
			// btnDelete
			// 
			this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
			this.btnDelete.Location = new System.Drawing.Point(200, 3);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(69, 22);
			this.btnDelete.TabIndex = 23;
			this.btnDelete.Text = "Delete";
			this.btnDelete.UseVisualStyleBackColor = false;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.Location = new System.Drawing.Point(345, 3);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(69, 22);
			this.btnCancel.TabIndex = 25;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = false;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnSave
			// 
			this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnSave.BackColor = System.Drawing.SystemColors.Control;
			this.btnSave.Location = new System.Drawing.Point(272, 3);
			this.btnSave.Name = "btnSave";
			this.btnSave.Size = new System.Drawing.Size(69, 22);
			this.btnSave.TabIndex = 24;
			this.btnSave.Text = "Save";
			this.btnSave.UseVisualStyleBackColor = false;
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// chkZoomToPipe
			// 
			this.chkZoomToPipe.Checked = true;
			this.chkZoomToPipe.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkZoomToPipe.Location = new System.Drawing.Point(16, 7);
			this.chkZoomToPipe.Name = "chkZoomToPipe";
			this.chkZoomToPipe.Size = new System.Drawing.Size(97, 15);
			this.chkZoomToPipe.TabIndex = 21;
			this.chkZoomToPipe.Text = "Zoom To Pipe";
			// 
			// btnNew
			// 
			this.btnNew.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnNew.BackColor = System.Drawing.SystemColors.Control;
			this.btnNew.Location = new System.Drawing.Point(128, 3);
			this.btnNew.Name = "btnNew";
			this.btnNew.Size = new System.Drawing.Size(69, 22);
			this.btnNew.TabIndex = 22;
			this.btnNew.Text = "New";
			this.btnNew.UseVisualStyleBackColor = false;
			this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Controls.Add(this.tabPage2);
			this.tabControl1.Controls.Add(this.tabPage3);
			this.tabControl1.Controls.Add(this.tabPage4);
			this.tabControl1.Location = new System.Drawing.Point(128, 3);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(286, 221);
			this.tabControl1.TabIndex = 1;
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.txtFINNo);
			this.tabPage1.Controls.Add(this.txtPlotLabel);
			this.tabPage1.Controls.Add(this.label26);
			this.tabPage1.Controls.Add(this.label20);
			this.tabPage1.Location = new System.Drawing.Point(4, 22);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(278, 195);
			this.tabPage1.TabIndex = 3;
			this.tabPage1.Text = "Pipe Run";
			// 
			// txtFINNo
			// 
			this.txtFINNo.Location = new System.Drawing.Point(10, 36);
			this.txtFINNo.Name = "txtFINNo";
			this.txtFINNo.Size = new System.Drawing.Size(96, 20);
			this.txtFINNo.TabIndex = 2;
			this.txtFINNo.TextChanged += new System.EventHandler(this.txtFINNo_TextChanged);
			// 
			// txtPlotLabel
			// 
			this.txtPlotLabel.Location = new System.Drawing.Point(10, 80);
			this.txtPlotLabel.Name = "txtPlotLabel";
			this.txtPlotLabel.Size = new System.Drawing.Size(257, 20);
			this.txtPlotLabel.TabIndex = 3;
			this.txtPlotLabel.TextChanged += new System.EventHandler(this.txtPlotLabel_TextChanged);
			// 
			// label26
			// 
			this.label26.Location = new System.Drawing.Point(10, 66);
			this.label26.Name = "label26";
			this.label26.Size = new System.Drawing.Size(60, 18);
			this.label26.TabIndex = 19;
			this.label26.Text = "Plot Label";
			// 
			// label20
			// 
			this.label20.Location = new System.Drawing.Point(10, 22);
			this.label20.Name = "label20";
			this.label20.Size = new System.Drawing.Size(43, 16);
			this.label20.TabIndex = 20;
			this.label20.Text = "FIN No.";
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.Add(this.btnMeasureStruct1Bottom);
			this.tabPage2.Controls.Add(this.btnCopyStruct1Bottom);
			this.tabPage2.Controls.Add(this.btnCopyStruct1FL);
			this.tabPage2.Controls.Add(this.btnCopyStruct1Top);
			this.tabPage2.Controls.Add(this.btnCopyStruct1Text);
			this.tabPage2.Controls.Add(this.label9);
			this.tabPage2.Controls.Add(this.txtStructureNo1);
			this.tabPage2.Controls.Add(this.btnNextStruct1);
			this.tabPage2.Controls.Add(this.btnPreviousStruct1);
			this.tabPage2.Controls.Add(this.lblStructure1Count);
			this.tabPage2.Controls.Add(this.label17);
			this.tabPage2.Controls.Add(this.label11);
			this.tabPage2.Controls.Add(this.label12);
			this.tabPage2.Controls.Add(this.label13);
			this.tabPage2.Controls.Add(this.txtTop1);
			this.tabPage2.Controls.Add(this.txtFlowLine1);
			this.tabPage2.Controls.Add(this.txtBottom1);
			this.tabPage2.Controls.Add(this.label6);
			this.tabPage2.Location = new System.Drawing.Point(4, 22);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(278, 195);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "Structure 1";
			this.tabPage2.Visible = false;
			// 
			// btnMeasureStruct1Bottom
			// 
			this.btnMeasureStruct1Bottom.Image = ((System.Drawing.Image)(resources.GetObject("btnMeasureStruct1Bottom.Image")));
			this.btnMeasureStruct1Bottom.Location = new System.Drawing.Point(246, 108);
			this.btnMeasureStruct1Bottom.Name = "btnMeasureStruct1Bottom";
			this.btnMeasureStruct1Bottom.Size = new System.Drawing.Size(23, 21);
			this.btnMeasureStruct1Bottom.TabIndex = 102;
			this.btnMeasureStruct1Bottom.Click += new System.EventHandler(this.btnMeasureStruct1Bottom_Click);
			// 
			// btnCopyStruct1Bottom
			// 
			this.btnCopyStruct1Bottom.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyStruct1Bottom.Image")));
			this.btnCopyStruct1Bottom.Location = new System.Drawing.Point(222, 108);
			this.btnCopyStruct1Bottom.Name = "btnCopyStruct1Bottom";
			this.btnCopyStruct1Bottom.Size = new System.Drawing.Size(23, 21);
			this.btnCopyStruct1Bottom.TabIndex = 101;
			this.btnCopyStruct1Bottom.Click += new System.EventHandler(this.btnCopyStruct1Bottom_Click);
			// 
			// btnCopyStruct1FL
			// 
			this.btnCopyStruct1FL.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyStruct1FL.Image")));
			this.btnCopyStruct1FL.Location = new System.Drawing.Point(222, 82);
			this.btnCopyStruct1FL.Name = "btnCopyStruct1FL";
			this.btnCopyStruct1FL.Size = new System.Drawing.Size(23, 21);
			this.btnCopyStruct1FL.TabIndex = 100;
			this.btnCopyStruct1FL.Click += new System.EventHandler(this.btnCopyStruct1FL_Click);
			// 
			// btnCopyStruct1Top
			// 
			this.btnCopyStruct1Top.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyStruct1Top.Image")));
			this.btnCopyStruct1Top.Location = new System.Drawing.Point(222, 56);
			this.btnCopyStruct1Top.Name = "btnCopyStruct1Top";
			this.btnCopyStruct1Top.Size = new System.Drawing.Size(23, 21);
			this.btnCopyStruct1Top.TabIndex = 99;
			this.btnCopyStruct1Top.Click += new System.EventHandler(this.btnCopyStruct1Top_Click);
			// 
			// btnCopyStruct1Text
			// 
			this.btnCopyStruct1Text.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyStruct1Text.Image")));
			this.btnCopyStruct1Text.Location = new System.Drawing.Point(222, 22);
			this.btnCopyStruct1Text.Name = "btnCopyStruct1Text";
			this.btnCopyStruct1Text.Size = new System.Drawing.Size(23, 21);
			this.btnCopyStruct1Text.TabIndex = 98;
			this.btnCopyStruct1Text.Click += new System.EventHandler(this.btnCopyStruct1Text_Click);
			// 
			// label6
			// 
			this.label6.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label6.Location = new System.Drawing.Point(6, 50);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(266, 86);
			this.label6.TabIndex = 97;
			this.label6.Text = "    Elevations";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage3
			// 
			this.tabPage3.Controls.Add(this.btnMeasureStruct2Bottom);
			this.tabPage3.Controls.Add(this.btnCopyStruct2Bottom);
			this.tabPage3.Controls.Add(this.btnCopyStruct2FL);
			this.tabPage3.Controls.Add(this.btnCopyStruct2Top);
			this.tabPage3.Controls.Add(this.btnCopyStrunct2Text);
			this.tabPage3.Controls.Add(this.txtBottom2);
			this.tabPage3.Controls.Add(this.label1);
			this.tabPage3.Controls.Add(this.label2);
			this.tabPage3.Controls.Add(this.label14);
			this.tabPage3.Controls.Add(this.btnPreviousStruct2);
			this.tabPage3.Controls.Add(this.lblStructure2Count);
			this.tabPage3.Controls.Add(this.label19);
			this.tabPage3.Controls.Add(this.txtTop2);
			this.tabPage3.Controls.Add(this.txtFlowLine2);
			this.tabPage3.Controls.Add(this.btnNextStruct2);
			this.tabPage3.Controls.Add(this.txtStructureNo2);
			this.tabPage3.Controls.Add(this.label15);
			this.tabPage3.Controls.Add(this.label8);
			this.tabPage3.Location = new System.Drawing.Point(4, 22);
			this.tabPage3.Name = "tabPage3";
			this.tabPage3.Size = new System.Drawing.Size(278, 195);
			this.tabPage3.TabIndex = 5;
			this.tabPage3.Text = "Structure 2";
			// 
			// btnMeasureStruct2Bottom
			// 
			this.btnMeasureStruct2Bottom.Image = ((System.Drawing.Image)(resources.GetObject("btnMeasureStruct2Bottom.Image")));
			this.btnMeasureStruct2Bottom.Location = new System.Drawing.Point(246, 108);
			this.btnMeasureStruct2Bottom.Name = "btnMeasureStruct2Bottom";
			this.btnMeasureStruct2Bottom.Size = new System.Drawing.Size(23, 21);
			this.btnMeasureStruct2Bottom.TabIndex = 103;
			this.btnMeasureStruct2Bottom.Click += new System.EventHandler(this.btnMeasureStruct2Bottom_Click);
			// 
			// btnCopyStruct2Bottom
			// 
			this.btnCopyStruct2Bottom.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyStruct2Bottom.Image")));
			this.btnCopyStruct2Bottom.Location = new System.Drawing.Point(222, 108);
			this.btnCopyStruct2Bottom.Name = "btnCopyStruct2Bottom";
			this.btnCopyStruct2Bottom.Size = new System.Drawing.Size(23, 21);
			this.btnCopyStruct2Bottom.TabIndex = 102;
			this.btnCopyStruct2Bottom.Click += new System.EventHandler(this.btnCopyStruct2Bottom_Click);
			// 
			// btnCopyStruct2FL
			// 
			this.btnCopyStruct2FL.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyStruct2FL.Image")));
			this.btnCopyStruct2FL.Location = new System.Drawing.Point(222, 82);
			this.btnCopyStruct2FL.Name = "btnCopyStruct2FL";
			this.btnCopyStruct2FL.Size = new System.Drawing.Size(23, 21);
			this.btnCopyStruct2FL.TabIndex = 101;
			this.btnCopyStruct2FL.Click += new System.EventHandler(this.btnCopyStruct2FL_Click);
			// 
			// btnCopyStruct2Top
			// 
			this.btnCopyStruct2Top.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyStruct2Top.Image")));
			this.btnCopyStruct2Top.Location = new System.Drawing.Point(222, 56);
			this.btnCopyStruct2Top.Name = "btnCopyStruct2Top";
			this.btnCopyStruct2Top.Size = new System.Drawing.Size(23, 21);
			this.btnCopyStruct2Top.TabIndex = 100;
			this.btnCopyStruct2Top.Click += new System.EventHandler(this.btnCopyStruct2Top_Click);
			// 
			// btnCopyStrunct2Text
			// 
			this.btnCopyStrunct2Text.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyStrunct2Text.Image")));
			this.btnCopyStrunct2Text.Location = new System.Drawing.Point(222, 22);
			this.btnCopyStrunct2Text.Name = "btnCopyStrunct2Text";
			this.btnCopyStrunct2Text.Size = new System.Drawing.Size(23, 21);
			this.btnCopyStrunct2Text.TabIndex = 99;
			this.btnCopyStrunct2Text.Click += new System.EventHandler(this.btnCopyStrunct2Text_Click);
			// 
			// label8
			// 
			this.label8.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label8.Location = new System.Drawing.Point(6, 50);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(266, 86);
			this.label8.TabIndex = 98;
			this.label8.Text = "    Elevations";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage4
			// 
			this.tabPage4.Controls.Add(this.btnCopyLengthText);
			this.tabPage4.Controls.Add(this.btnNextSummary);
			this.tabPage4.Controls.Add(this.btnPreviousSummary);
			this.tabPage4.Controls.Add(this.lblSummaryCount);
			this.tabPage4.Controls.Add(this.label5);
			this.tabPage4.Controls.Add(this.cboSize);
			this.tabPage4.Controls.Add(this.cboType);
			this.tabPage4.Controls.Add(this.label3);
			this.tabPage4.Controls.Add(this.label4);
			this.tabPage4.Controls.Add(this.txtLength);
			this.tabPage4.Controls.Add(this.label21);
			this.tabPage4.Location = new System.Drawing.Point(4, 22);
			this.tabPage4.Name = "tabPage4";
			this.tabPage4.Size = new System.Drawing.Size(278, 195);
			this.tabPage4.TabIndex = 4;
			this.tabPage4.Text = "Pipe";
			this.tabPage4.Visible = false;
			// 
			// btnCopyLengthText
			// 
			this.btnCopyLengthText.Image = ((System.Drawing.Image)(resources.GetObject("btnCopyLengthText.Image")));
			this.btnCopyLengthText.Location = new System.Drawing.Point(144, 96);
			this.btnCopyLengthText.Name = "btnCopyLengthText";
			this.btnCopyLengthText.Size = new System.Drawing.Size(23, 21);
			this.btnCopyLengthText.TabIndex = 94;
			this.btnCopyLengthText.Click += new System.EventHandler(this.btnCopyLengthText_Click);
			// 
			// Drainage
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(418, 217);
			this.Controls.Add(this.panelSave);
			this.Controls.Add(this.statusBar);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.listBoxPipeRuns);
			this.Controls.Add(this.label7);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximizeBox = false;
			this.Menu = this.mainMenu;
			this.MinimizeBox = false;
			this.Name = "Drainage";
			this.ShowInTaskbar = false;
			this.Text = "Earthwork Record System - Drainage Report";
			this.Deactivate += new System.EventHandler(this.Drainage_Deactivate);
			this.Load += new System.EventHandler(this.Drainage_Load);
			this.Activated += new System.EventHandler(this.Drainage_Activated);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.Drainage_Closing);
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanelMsg)).EndInit();
			this.panelSave.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.tabPage1.PerformLayout();
			this.tabPage2.ResumeLayout(false);
			this.tabPage2.PerformLayout();
			this.tabPage3.ResumeLayout(false);
			this.tabPage3.PerformLayout();
			this.tabPage4.ResumeLayout(false);
			this.tabPage4.PerformLayout();
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Runs once before the form is first shown. It creates the working lists, reads pipe
		/// types, colours and buffers from App.xmlSettings, builds an empty DataSet schema and
		/// creates the helper objects. The two Enabled lines at the end undo the disabling caused
		/// by the Text and DataSource assignments made earlier in this method.
		/// </summary>
		private void Drainage_Load(object sender, System.EventArgs e)
		{
			// These are created here rather than where they are declared, so they are null until
			// Load has run.
			DrainageLine = new Application.ReferenceElement();
			Structure1Label = new Application.ReferenceElement();
			Structure2Label = new Application.ReferenceElement();

			// Initialize some local variables.
			DrainageRunIDs = new ArrayList();
			// The lists start empty; ClearTables later clears these same objects in place.
			PipeInfoIDs = new ArrayList();
			Structure1IDs = new ArrayList();
			Structure2IDs = new ArrayList();
			// Zero means nothing selected, which the one-based navigation code treats as out of
			// range.
			Structure1Index = 0;
			Structure2Index = 0;
			PipeInfoIndex = 0;

			// One catch covers the whole block, so the first failing read skips every later
			// setting. A missing attribute or an order or buffer value that Convert cannot parse
			// are examples. Pipe types added before the failure stay in the list, and later
			// colours keep their "1" defaults.
			try 
			{
				// Load the list of valid pipe types.
				PipeTypeList = new ArrayList();
				
				// Get a list of nodes settings for this form.
				XmlNodeList types = App.xmlSettings.SelectNodes("./XSSettingsMetaData/Drainage/PipeTypes/PipeType");
				
				// Create and populate a new array list pair.
				foreach (XmlNode node in types)
				{
					string abbreviation = XmlHelper.GetAttributeValue(node, "abbr");
					string description = XmlHelper.GetAttributeValue(node, "desc");
					// The order attribute becomes the combo box value and is the key LoadPipeSizes
					// uses to find this type's PipeSize node.
					int order = Convert.ToInt32(XmlHelper.GetAttributeValue(node, "order"));

					// Each configured PipeType node becomes one list entry, in document order.
					Peltelin.XS.Methods.Drainage.PipeType type = new Peltelin.XS.Methods.Drainage.PipeType(description,abbreviation,order);
					PipeTypeList.Add(type);
				}
				// Assigning DataSource fires cboPipeType_SelectedIndexChanged with ListBoxChange
				// false. That loads sizes for the first type and disables the list, which the end
				// of this method enables again.
				cboType.DataSource = PipeTypeList;
				cboType.DisplayMember = "DisplayValue";
				cboType.ValueMember = "DisplayOrder";
				
				// Extract the line colors and line weight information from the configuration file.
				DrainageLineColor = XmlHelper.GetAttributeValue(App.xmlSettings,"/XSSettingsMetaData/DisplayElements/DrainageLine","color");
				DrainageLineWeight = XmlHelper.GetAttributeValue(App.xmlSettings,"/XSSettingsMetaData/DisplayElements/DrainageLine","weight");
				
				// Each colour and weight pair is read from its own DisplayElements node and later
				// sent with that element type's highlight messages.
				Structure1Color = XmlHelper.GetAttributeValue(App.xmlSettings,"/XSSettingsMetaData/DisplayElements/Structure1Label","color");
				Structure1Weight = XmlHelper.GetAttributeValue(App.xmlSettings,"/XSSettingsMetaData/DisplayElements/Structure1Label","weight");
	
				Structure2Color = XmlHelper.GetAttributeValue(App.xmlSettings,"/XSSettingsMetaData/DisplayElements/Structure2Label","color");
				Structure2Weight = XmlHelper.GetAttributeValue(App.xmlSettings,"/XSSettingsMetaData/DisplayElements/Structure2Label","weight");

				// Extract the vertical buffer size information from the configuration file.
				string strBuffer = XmlHelper.GetAttributeValue(App.xmlSettings,"/XSSettingsMetaData/Drainage","xs_buffer_above_elev");
				strBuffer = strBuffer.Trim();
				// Both vertical buffers are stored on App rather than on this form.
				App.XsBufferAboveElev = Convert.ToDouble(strBuffer);
				strBuffer = XmlHelper.GetAttributeValue(App.xmlSettings,"/XSSettingsMetaData/Drainage","xs_buffer_below_elev");
				strBuffer = strBuffer.Trim();
				App.XsBufferBelowElev = Convert.ToDouble(strBuffer);
			}
			catch 
			{
				// No need to do anything here, we assume there are no valid values for this section in the configuration file.
			}

			// The title is built here with a 60-character path limit, but SetPrompts runs later
			// with a 38 limit and its version is the one left showing.
			App.DialogTitleRoot = DrainageTitleRoot;
			this.Text = App.DialogTitleRoot + " - " + StringHelper.TruncatePath(CurrentFilename,60);

			// Initialize the form.
			Peltelin_Fin = App.SendMessage("ExpandConfigValue:PELTELIN_FIN");  // Financial Implementation Number
			// Trimmed config text becomes the default FIN for cleared controls; btnNew reads the
			// value again each time.
			Peltelin_Fin = Peltelin_Fin.Trim();
			txtFINNo.Text = Peltelin_Fin;
			// The ratio is reset to 2 on every load. The bottom measurement divides by it, and
			// SetPrompts shows it as 1:2 in the menu.
			App.XsRatioValue = 2;

			// Initialize the Xs application storage.
			App.XsDataSet = new DataSet("XSData");

			// Define the data set operations methods.
			DataSetMethods = new XsDataSetMethods(App);
			// Same sequence as ClearTables. The tables are built first and the relations last,
			// since each relation needs its tables to exist.
			DataSetMethods.BuildXSCellsTable();
			DataSetMethods.BuildPipeRunsTable();
			DataSetMethods.BuildDrainageStructuresTable();
			DataSetMethods.BuildReferenceElementsTable();
			DataSetMethods.BuildDrainageStormDrainSpreadsheetTable();
			DataSetMethods.BuildAlignmentsTable();
			DataSetMethods.BuildAlignmentPointsTable();
			DataSetMethods.DefineAlignmentPointsRelation();
			DataSetMethods.DefineReferenceElementsRelation();

			// Define the data set operations methods.
			DrainageMethods = new DrainageOperations(App);

			// Setup the system prompts.
			SetPrompts();
			// The freshly built set has nothing unsaved.
			SaveChangesFlag = false;
			listBoxPipeRuns.Enabled = true;
			btnNew.Enabled = true;
		}

		/// <summary>
		/// Runs on every activation. The handshake and positioning run only the first time, guarded
		/// by FormInitialized.
		/// </summary>
		private void Drainage_Activated(object sender, System.EventArgs e)
		{
			if (!FormInitialized)
			{
				FormInitialized = true;
				// Sends this window's handle in a SetAppWindowOwned message. Reading Handle
				// creates the window handle if it does not exist yet.
				App.SendMessage("SetAppWindowOwned:"+Handle.ToString());
		
				// Move the window to the front and position it below MicroStation.
				SetDesktopLocation(200, 150);
			} 

			// If we don't have focus, then return because another program is handling focus.
			if (App.MessageBoxExFocus()) 
			{
				return;
			}

			// Do other things now that we have the focus.
			SetPrompts();	
			// Captions are refreshed first. App.ActivateModalForm then works with the ModalForm
			// that the Settings, Ratio and About handlers register.
			App.ActivateModalForm();
		}

		/// <summary>
		/// Handles every close request, including Exit, which calls Close.
		/// </summary>
		private void Drainage_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			DialogResult okToCloseResult;
			string strQuestion = "";

			// First pass, with AllowClose false: ask about saving, send the host its shutdown
			// command, then cancel this close. The second pass starts from the CloseApplication
			// message. It finds AllowClose true, skips this block and lets the form close.
			if (!AllowClose)
			{
				// Prompt about saving changes if the user made attempted to mak changes.
				if (SaveChangesFlag)
				{
					// Example prompt: Do you want to save changes you made to 'C:\jobs\run.xml'?
					strQuestion = "Do you want to save changes you made to '";
					strQuestion += CurrentFilename;
					strQuestion += "'?";

					okToCloseResult = System.Windows.Forms.MessageBox.Show(strQuestion, App.DialogTitleRoot, MessageBoxButtons.YesNoCancel,
						MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
					// Cancel stops the close entirely. No falls through to shutdown without
					// saving.
					if (okToCloseResult == DialogResult.Cancel) 
					{
						e.Cancel = true;
						return;
					}
					if (okToCloseResult == DialogResult.Yes) 
					{
						// Same save choice as mnuFileSave_Click but without the SetPrompts
						// refresh. If the Save dialog is dismissed, nothing is written and
						// shutdown still continues.
						if (!System.IO.File.Exists(CurrentFilename))
						{
							// Prompt for the file name if the original file doesn't exist.
							saveFileDialog.Title = "Save Earthwork Record System - Drainage File";
							saveFileDialog.FileName = CurrentFilename;
							saveFileDialog.Filter = FileExtOptions;
							saveFileDialog.DefaultExt = "xml";
							saveFileDialog.FilterIndex = 1;
							// FilterIndex 1 and DefaultExt "xml" make a name typed without an
							// extension end in .xml.
							if(saveFileDialog.ShowDialog() == DialogResult.OK)
							{
								// User chose a file and pressed the OK button.
								CurrentFilename = saveFileDialog.FileName;
								App.XsDataSet.WriteXml(CurrentFilename);
								SaveChangesFlag = false;
							}
						}
						else
						{
							// Just save the changes to the existing file.
							App.XsDataSet.WriteXml(CurrentFilename);
						}
					}
				}

				// Restore the focus to Microstation.
				App.SendMessage("SetMicroStationTop");

				// Shutdown Microstation.
				string strResult = "";
				// With no host connection the handler returns with e.Cancel still false, so the
				// form closes at once.
				if (ConnectToMS)
				{
					// The host's reply text is kept; an empty reply shows nothing.
					strResult = App.SendMessage("DrainageCMD:CloseApplication");
				}
				else
				{
					return;
				}

				// Done closing, now let Windows do the rest.
				if (strResult.Length > 0)
				{
					// A non-empty reply is shown as-is before the close is cancelled.
					MessageBox.Show(strResult);
				}

				// Cancel the current closing operation and let MicroStation handle it.
				e.Cancel = true;
			}
		}


		/// <summary>
		/// Sets the various form control captions based on the application settings
		/// </summary>
		private void SetPrompts()
		{
			// Build the current title for the dialog title.
			mnuRatio.Text = "Horizontal/Vertical Ratio 1:" + this.App.XsRatioValue.ToString();

			// Set the current window caption.
			this.Text = DrainageTitleRoot + " - " + StringHelper.TruncatePath(CurrentFilename,38);
		}


		/// <summary>
		/// Updates all the tabs in the control, prior to changing tabs.
		/// </summary>
		private void UpdateTabControl()
		{
			// Tab 0, Pipe Run, needs no refresh. Tabs 1 to 3 redraw their current item, because
			// each ChangeSelected method sends view commands only while its own tab is selected.
			int intTab = tabControl1.SelectedIndex;
			if (intTab == 0) return;
			if (intTab == 1) {ChangeSelectedStructure1();return;}
			if (intTab == 2) {ChangeSelectedStructure2();return;}
			if (intTab == 3) {ChangeSelectedPipeInfoSummary();return;}
		}


		/// <summary>
		/// Replaces the cboSize items with the comma-separated ENGLISH size list of the pipe type
		/// whose order attribute equals pipe_type_index. Example: order "2" with inner text
		/// "12,15,18" gives items "12", "15" and "18". Spaces after commas stay in the items, and
		/// empty text gives one empty item.
		/// </summary>
		private void LoadPipeSizes(string pipe_type_index)
		{
			// Load the list of valid pipe sizes.
			string[] pipeSizes;

			// Build the complete path string.
			string strPath = "/XSSettingsMetaData/Drainage/PipeTypes/PipeType[@order='";
			// The value goes into the XPath predicate as raw text, so it must be a plain value
			// like the DisplayOrder numbers passed by cboPipeType_SelectedIndexChanged.
			strPath += pipe_type_index;
			strPath += "']/PipeSize[@units='ENGLISH']";

			// Get a comma-separated list of valid sizes for this pipe type.
			cboSize.Items.Clear();
			// Only the first matching PipeSize node's text is read.
			string pipe_size_string = XmlHelper.GetInnerText(App.xmlSettings, strPath);
			pipeSizes = pipe_size_string.Split(',');
			for (int index = 0; index < pipeSizes.Length; index++)
			{
				// Items are added in the order they appear in the configuration text.
				cboSize.Items.Add(pipeSizes.GetValue(index).ToString());
			}
		}


        /// <summary>
        /// Clear all the tables and create a new data file. Filed Menu Option
        /// </summary>

        private void mnuFileNew_Click(object sender, System.EventArgs e)
		{
			// Starts a new, empty data set under a chosen name. The optional save runs first, and
			// choosing Cancel at the prompt leaves everything as it was. Nothing is written to the
			// chosen file here; it exists only after a later save.
			DialogResult messageResult;
			string strQuestion = "";

			// Prompt about saving changes if the user made attempted to mak changes.
			if (SaveChangesFlag)
			{
				strQuestion = "Do you want to save changes you made to '";
				strQuestion += CurrentFilename;
				strQuestion += "'?";

				messageResult = System.Windows.Forms.MessageBox.Show(strQuestion,this.DrainageTitleRoot, MessageBoxButtons.YesNoCancel, 
					MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
				// Cancel keeps the current data and skips the file dialog.
				if (messageResult == DialogResult.Cancel) return;

				if (messageResult == DialogResult.Yes) 
				{
					// Save the changes, asking for a file name if the file doesn't exist.
					mnuFileSave_Click(sender, e);
				}
			}
			
			openFileDialog.Title = "New Earthwork Record System - Drainage File";
			openFileDialog.FileName = "Untitled";
			// CheckFileExists false lets the user type a name that does not exist yet.
			openFileDialog.CheckFileExists = false;
			openFileDialog.Filter = FileExtOptions;
			openFileDialog.DefaultExt = "xml";
			openFileDialog.FilterIndex = 1;
			if(openFileDialog.ShowDialog() == DialogResult.OK)
			{
				// User chose a file and pressed the OK button.
				CurrentFilename = openFileDialog.FileName;

                // ClearTables replaces App.XsDataSet and empties the lists; the blank set has
                // nothing unsaved.
                ClearTables();
				SaveChangesFlag = false;
				SetPrompts();
			}
		}


        /// <summary>
        /// Open a new data file. Filed Menu Option
        /// </summary>
        private void mnuFileOpen_Click(object sender, System.EventArgs e)
		{
			// Reads a saved data file into a freshly built schema and lists its runs in the list
			// box.
			DialogResult messageResult;
			string strQuestion = "";

			// Prompt about saving changes if the user made attempted to mak changes.
			if (SaveChangesFlag)
			{
				strQuestion = "Do you want to save changes you made to '";
				strQuestion += CurrentFilename;
				strQuestion += "'?";

				messageResult = System.Windows.Forms.MessageBox.Show(strQuestion,this.DrainageTitleRoot, MessageBoxButtons.YesNoCancel, 
					MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
				// Cancel at the save prompt leaves the current file loaded.
				if (messageResult == DialogResult.Cancel) return;

				if (messageResult == DialogResult.Yes) 
				{
					//Save the changes, asking for a file name if the file doesn't exist.
						mnuFileSave_Click(sender, e);
				}
			}
			
			openFileDialog.Title = "Open Earthwork Record System - Drainage File";
			openFileDialog.FileName = CurrentFilename;
			// Unlike New, the chosen file must exist.
			openFileDialog.CheckFileExists = true;
			openFileDialog.Filter = FileExtOptions;
			openFileDialog.DefaultExt = "xml";
			openFileDialog.FilterIndex = 1;
			// Dismissing the dialog changes nothing, even after a save has already run above.
			if(openFileDialog.ShowDialog() == DialogResult.OK)
			{
				// User chose a file and pressed the OK button.
				CurrentFilename = openFileDialog.FileName;

				// Must come before ReadXml, so the file loads into an empty set whose tables and
				// relations are already defined rather than on top of the old data.
				ClearTables();

				// Read the new file data.
				App.XsDataSet.ReadXml(CurrentFilename);

				// Populate the list box with the run names.
				DataView sortedView = new DataView(App.XsDataSet.Tables["PipeRuns"]);
				// No Sort is set, so runs appear in table order. Each ID goes through int and
				// back, which normalises it; for example an ID text of "007" becomes "7".
				for (int index = 0; index < sortedView.Count; index++)
				{
					DataRowView currentRow = sortedView[index];
					String label = currentRow["RunLabel"].ToString();
					int id = Convert.ToInt32(currentRow["ID"].ToString());
					this.DrainageRunIDs.Add(id.ToString());
					// The ID and the label are appended together, keeping both collections
					// aligned.
					this.listBoxPipeRuns.Items.Add(label);
				}
				if (sortedView.Count > 0) 
				{
					// Setting SelectedIndex raises listBoxPipeRuns_SelectedIndexChanged, which
					// loads the first run into the tabs with ListBoxChange true.
					listBoxPipeRuns.SelectedIndex = 0;
				}
				SaveChangesFlag = false;
				SetPrompts();
			}
		}

        /// <summary>
        /// Close the current data file without exiting the program. Filed Menu Option
        /// </summary>
        private void mnuFileClose_Click(object sender, System.EventArgs e)
		{
			// Prompt about saving changes if the user made attempted to mak changes.
			DialogResult messageResult;
			string strQuestion = "";
			if (SaveChangesFlag)
			{
				strQuestion = "Do you want to save changes you made to '";
				strQuestion += CurrentFilename;
				strQuestion += "'?";

				messageResult = System.Windows.Forms.MessageBox.Show(strQuestion,this.DrainageTitleRoot, MessageBoxButtons.YesNoCancel, 
					MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
				// Cancel keeps the file open; No closes it and discards the changes.
				if (messageResult == DialogResult.Cancel) return;
				if (messageResult == DialogResult.Yes) 
				{
					// Save the changes, asking for a file name if the file doesn't exist.
					mnuFileSave_Click(sender, e);
				}
			}

			// Clear data variables.
			DrainageRunIDs = new ArrayList();
			PipeInfoIDs = new ArrayList();
			Structure1IDs = new ArrayList();
			Structure2IDs = new ArrayList();
			Structure1Index = 0;
			Structure2Index = 0;
			PipeInfoIndex = 0;

			// Clear prompts.
			CurrentFilename = "Untitled";
            // With CurrentFilename back to "Untitled", the next Save asks for a name, and
            // SetPrompts below shows Untitled in the title.
            ClearTables();

			// Setup the system prompts.
			SaveChangesFlag = false;
			SetPrompts();
		}


        /// <summary>
        /// Save the data file. Filed Menu Option
        /// </summary>
        private void mnuFileSave_Click(object sender, System.EventArgs e)
		{
			// A file that exists is overwritten in place. Otherwise the Save dialog asks for a
			// name, and dismissing it writes nothing. The New, Open and Close handlers call this
			// method directly to save before they replace data.
			if (!System.IO.File.Exists(CurrentFilename))
			{
				// Prompt for the file name if the original file doesn't exist.
				saveFileDialog.Title = "Save Earthwork Record System - Drainage File";
				saveFileDialog.FileName = CurrentFilename;
				saveFileDialog.Filter = FileExtOptions;
				saveFileDialog.DefaultExt = "xml";
				saveFileDialog.FilterIndex = 1;
				if(saveFileDialog.ShowDialog() == DialogResult.OK)
				{
					// User chose a file and pressed the OK button.
					CurrentFilename = saveFileDialog.FileName;
					// The chosen name becomes current only after a dialog OK, and the flag is
					// cleared only when a write follows.
					App.XsDataSet.WriteXml(CurrentFilename);
					SaveChangesFlag = false;
				}
			}
			else
			{
				// Just save the changes to the existing file.
				App.XsDataSet.WriteXml(CurrentFilename);
			}
			
			// Update the display of the current filename.
			SetPrompts();
		}


        /// <summary>
        /// Always asks for a name, even when the current file exists, and makes the chosen file
        /// current.
        /// </summary>
        private void mnuFileSaveAs_Click(object sender, System.EventArgs e)
		{
			// Prompt for the file name to save.
			saveFileDialog.Title = "Save Earthwork Record System - Drainage File As...";
			saveFileDialog.FileName = CurrentFilename;
			saveFileDialog.Filter = FileExtOptions;
			saveFileDialog.DefaultExt = "xml";
			saveFileDialog.FilterIndex = 1;
			// On dismissal neither the file name nor the flag changes.
			if(saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				// User chose a file and pressed the OK button.
				CurrentFilename = saveFileDialog.FileName;
				App.XsDataSet.WriteXml(CurrentFilename);
				SaveChangesFlag = false;

				// Update the display of the current filename.
				SetPrompts();
			}
		}


		/// <summary>
		/// Writes the run data to a plot file through DrainageMethods. The file dialog appears only
		/// while DLBFilename names no existing file; later exports reuse that path and go straight
		/// to the overwrite-or-append question.
		/// </summary>
		private void mnuFileExportToDLB_Click(object sender, System.EventArgs e)
		{
			// Path.GetDirectoryName("Untitled") gives an empty string, which leaves the dialog on
			// its default folder.
			saveFileDialog.InitialDirectory = Path.GetDirectoryName(DLBFilename);

			if (!System.IO.File.Exists(DLBFilename))
			{
				// Prompt for the file name if the original file doesn't exist.
				saveFileDialog.Title = "Save Drainage Earthwork Record System File";
				saveFileDialog.FileName = DLBFilename;
				saveFileDialog.Filter = DLBFileExtOptions;
				// "dle" matches the English entry that FilterIndex 1 selects.
				saveFileDialog.DefaultExt = "dle";
				saveFileDialog.FilterIndex = 1;
				// Dismissing the dialog ends the export before any file question is asked.
				if(saveFileDialog.ShowDialog() == DialogResult.OK)
				{
					// User chose a file and pressed the OK button.
					DLBFilename = saveFileDialog.FileName;
				} 
				else
				{
					return;
				}
			}

			// Prompt to overwrite or append the DLBPlot file.
			bool overwrite = true;
			// Reached both for a path picked just now and for one reused from an earlier export.
			if (System.IO.File.Exists(DLBFilename))
			{
				string strQuestion = "Do you want to overwrite the current file: " + DLBFilename + "\n\n";
				strQuestion += "Select 'Yes' to overwrite the file's data with the current data.\n";
				strQuestion += "Select 'No' to append the current data to the end of the file.";
			
				// The answer comes back as text and is compared with "Yes" and "No". Any other
				// answer, such as Cancel, ends the export with nothing written.
				string strAnswer = App.ShowQuestionBox(strQuestion, DrainageTitleRoot, MessageBoxButtons.YesNoCancel);
				if (strAnswer != "Yes" && strAnswer != "No") return;
				if (strAnswer == "Yes")
				{
					overwrite = false;
				}
			}

			// Only the flag and the path are passed; this form does not hand over the run data
			// here.
			DrainageMethods.GenerateDrainageEarthworkRecordSystemPlotFile(overwrite, DLBFilename);
		}


		private void mnuFileDLBPlotEnglish_Click(object sender, System.EventArgs e)
		{
			// The letter is passed as the program's command-line argument; the Metric item passes
			// "M".
			OpenDLBPlotProgram("E");
		}


		private void mnuFileDLBPlotMetric_Click(object sender, System.EventArgs e)
		{
			OpenDLBPlotProgram("M");
		}

		private void mnuFileGeneratePiperunIndex_Click(object sender, System.EventArgs e)
		{

		}

		private void mnuFileGenerateStructureIndex_Click(object sender, System.EventArgs e)
		{
		}


		private void mnuFileExit_Click(object sender, System.EventArgs e)
		{
			// Close raises Drainage_Closing, so Exit follows the same save prompt and host
			// shutdown path as the window's close box.
			Close();
		}


		private void mnuSettingsSearchAreaBuffer_Click(object sender, System.EventArgs e)
		{
			// Prompt for a new search area buffer distance.
			SearchBufferDialog = new SearchAreaBufferDialog(App);
			// A new dialog is created each time and registered as App.ModalForm before it is
			// shown, so Drainage_Activated can bring it back through App.ActivateModalForm.
			App.ModalForm = SearchBufferDialog;
			App.ShowChildForm(SearchBufferDialog);
		}


		private void mnuRatio_Click(object sender, System.EventArgs e)
		{
			// Prompt for a new ratio.
			SetRatioDialog = new XsRatioDialog(App);
			// SetPrompts, called on each activation, rebuilds this menu's caption from
			// App.XsRatioValue.
			App.ModalForm = SetRatioDialog;
			App.ShowChildForm(SetRatioDialog);
		}


        private void mnuHelpContents_Click(object sender, System.EventArgs e)
		{
			// BaseDirectory normally ends with a separator, so plain concatenation gives the full
			// help file path.
			string strHelpFile = AppDomain.CurrentDomain.BaseDirectory + "ERS_Drainage.chm";
			if (System.IO.File.Exists(strHelpFile))
			{
				// Opens the help file at its table of contents, with this form as parent.
				Help.ShowHelp(this, strHelpFile, HelpNavigator.TableOfContents);
			}
			else
			{
				string strMessage = "Unable to find Help file: " + strHelpFile;
				MessageBox.Show(strMessage, this.DrainageTitleRoot, MessageBoxButtons.OK,MessageBoxIcon.Warning);
			}
		}


		private void mnuHelpAbout_Click(object sender, System.EventArgs e)
		{
			// Prompt for the About dialog.
			string strVersion = "Earthwork Record System - Drainage: This program gathers the information necessary to plot the drainage report.";
			// The description text is passed to the dialog together with App.
			DlgAboutDialog = new AboutDialog(App,strVersion);
			App.ModalForm = DlgAboutDialog;
			App.ShowChildForm(DlgAboutDialog);
		}


		/// <summary>
		/// Updates all the controls when the user selects a different pipe run.
		/// </summary>
		private void listBoxPipeRuns_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// ListBoxChange is true only while ChangeDrainageRun runs, so the change events raised
			// as the run loads leave the list and New button enabled.
			ListBoxChange = true;
			ChangeDrainageRun();
			ListBoxChange = false;
		}


		/// <summary>
		/// Updates all the controls when the user selects a different pipe type.
		/// </summary>
        private void cboPipeType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// SelectedItem is a PipeType from PipeTypeList, and its DisplayOrder selects the size
			// list. Sizes reload on every type change, including the ones ChangeDrainageRun makes
			// in code.
			LoadPipeSizes(((Peltelin.XS.Methods.Drainage.PipeType)cboType.SelectedItem).DisplayOrder.ToString());
			if (!ListBoxChange)
			{
				// A user's type change counts as an edit, as the text boxes do.
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		/// <summary>
		/// These buttons are enabled only when the step stays within 1 to Count, as
		/// ChangeSelectedStructure1 sets them, so the index cannot leave that range through them.
		/// </summary>
		private void btnPreviousStruct1_Click(object sender, System.EventArgs e)
		{
			Structure1Index--;
			ChangeSelectedStructure1();
		}


		private void btnNextStruct1_Click(object sender, System.EventArgs e)
		{
			// Example: from 2 of 5, Next makes the index 3 and shows "3 of 5".
			Structure1Index++;
			ChangeSelectedStructure1();
		}


		private void btnPreviousStruct2_Click(object sender, System.EventArgs e)
		{
			Structure2Index--;
			ChangeSelectedStructure2();
		}


		private void btnNextStruct2_Click(object sender, System.EventArgs e)
		{
			Structure2Index++;
			ChangeSelectedStructure2();
		}


		private void btnPreviousSummary_Click(object sender, System.EventArgs e)
		{
			// Same bounded stepping as the structure buttons, for the summary-sheet list.
			PipeInfoIndex--;
			ChangeSelectedPipeInfoSummary();
		}


		private void btnNextSummary_Click(object sender, System.EventArgs e)
		{
			PipeInfoIndex++;
			ChangeSelectedPipeInfoSummary();
		}


		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Runs for user tab clicks and for changes made in code, and redraws the item of the
			// tab now shown.
			UpdateTabControl();
		}


		/// <summary>
		/// Adds a placeholder run to the PipeRuns table and selects it. The ID is read before
		/// EndEdit, from the value the row holds as soon as AddNew returns. The label and the ID
		/// are appended together so both collections stay aligned.
		/// </summary>
		private void btnNew_Click(object sender, System.EventArgs e)
		{
			string strFINNo = App.SendMessage("ExpandConfigValue:PELTELIN_FIN");
			strFINNo = strFINNo.Trim();

			// Follows the S1Label to S2Label pattern that btnSave uses for RunLabel, with both
			// labels still unknown.
			string strLabel = "?? to ??";
			DataView viewPipeRuns = new DataView(App.XsDataSet.Tables["PipeRuns"]);
			
			DataRowView newPipeRunRow = viewPipeRuns.AddNew();
			// The FIN comes fresh from the configuration, not from the value cached at load.
			int id = Convert.ToInt32(newPipeRunRow["ID"].ToString());
			newPipeRunRow["RunLabel"] = strLabel;
			newPipeRunRow["FIN"] = strFINNo;
			newPipeRunRow["S1Label"] = "??";
			newPipeRunRow["S2Label"] = "??";
			newPipeRunRow.EndEdit();
			SaveChangesFlag = true;

			// Update the local collection.
			this.DrainageRunIDs.Add(id.ToString());
			this.listBoxPipeRuns.Items.Add(strLabel);
			if (listBoxPipeRuns.Items.Count > 0) 
			{
				// Selecting the new last item raises SelectedIndexChanged, which loads the
				// placeholder into the tabs. Count is at least 1 here since an item was just
				// added.
				listBoxPipeRuns.SelectedIndex = listBoxPipeRuns.Items.Count-1;
			}
			listBoxPipeRuns.Enabled = true;
			btnNew.Enabled = true;
		}


		/// <summary>
		/// Removes the selected run from the table, the ID list and the list box, then clears the
		/// tabs. The ID is read before RemoveAt. The list box item is removed only after the
		/// controls are reset, so SelectedIndex still points at the deleted entry until then.
		/// </summary>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			// Exit if no rows are loaded.
			if (listBoxPipeRuns.SelectedIndex < 0) return;

			// Prompt for user confirmation.
			string strMsgCaption = "Delete Pipe Run?";
			string strMessageBoxText = "You are about to delete the current Pipe Run:\n\n";
			strMessageBoxText += listBoxPipeRuns.SelectedItem.ToString();
			strMessageBoxText += "\n\n";
			strMessageBoxText += "Do you want to permanently delete it?";
			string strResult = App.ShowMessageBox(strMessageBoxText, strMsgCaption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
			// Only an explicit Yes continues; No and Cancel both keep the run.
			if (strResult != "Yes") return;

			// Remove the id from the collection
			string id = DrainageRunIDs[listBoxPipeRuns.SelectedIndex].ToString();
			// Removes the same position that the list box item will lose below, keeping the two
			// collections aligned.
			DrainageRunIDs.RemoveAt(listBoxPipeRuns.SelectedIndex);

			// Filter for the row and delete it.
			DataView sortedView = new DataView(App.XsDataSet.Tables["PipeRuns"]);
			// The ID filter normally matches one row. Deleted rows drop out of the current-row
			// views that the lookups here use.
			sortedView.RowFilter = "ID = '" + id + "'";
			for(int index = 0; index < sortedView.Count; index++)
			{
				sortedView[index].Delete();
			}
		
			// Clear the prompts.
			txtFINNo.Text = Peltelin_Fin;
			// Clearing the controls raises their change handlers, which disable the list and New
			// button; the lines after RemoveAt enable them again.
			txtPlotLabel.Text = "";
			cboType.Text = "";
			cboSize.Text = "";
			txtLength.Text = "";
			txtStructureNo1.Text = "";
			txtTop1.Text = "";
			txtFlowLine1.Text = "";
			txtBottom1.Text = "";
			txtStructureNo2.Text = "";
			txtTop2.Text = "";
			txtFlowLine2.Text = "";
			txtBottom2.Text = "";
			// Setting SelectedIndex to -1 raises SelectedIndexChanged. ChangeDrainageRun then
			// returns at once because nothing is selected, so the cleared controls stay blank.
			listBoxPipeRuns.Items.RemoveAt(listBoxPipeRuns.SelectedIndex);
			listBoxPipeRuns.SelectedIndex = -1;
			listBoxPipeRuns.Enabled = true;
			btnNew.Enabled = true;
			                     
			// Set the changes flag.
			this.SaveChangesFlag = true;
		}


		private void btnSave_Click(object sender, System.EventArgs e)
		{
			// Exit if there a nothing to save.
			if (DrainageRunIDs.Count == 0)
				return;
			// A selection must exist and also be a valid position in DrainageRunIDs.
			if (listBoxPipeRuns.SelectedIndex < 0)
				return;
			if (listBoxPipeRuns.SelectedIndex >= DrainageRunIDs.Count)
				return;

			// Find the currently selected PipeRuns element in the PipeRuns table.
			DataView sortedView = new DataView(App.XsDataSet.Tables["PipeRuns"]);
			sortedView.RowFilter = "ID = '" + DrainageRunIDs[listBoxPipeRuns.SelectedIndex].ToString() + "'";
			// Nothing is saved if the run's row is no longer in the table.
			if (sortedView.Count < 1) return;

			// Example: structures "S12" and "S14" give the run label "S12 to S14", which also
			// replaces the list box text below.
			string runTitle = txtStructureNo1.Text + " to " + txtStructureNo2.Text;
			DataRowView row = sortedView[0];
			row["RunLabel"] = runTitle;
			row["FIN"] = txtFINNo.Text;
			row["PlotLabel"] = txtPlotLabel.Text;
			row["S1Label"] = txtStructureNo1.Text;
			if (txtTop1.Text.Trim().Length > 0) 
				row["S1Top"] = Convert.ToDouble(txtTop1.Text);
			else
				row["S1Top"] = System.DBNull.Value;
			if (txtFlowLine1.Text.Trim().Length > 0) 
				row["S1FlowLine"] = Convert.ToDouble(txtFlowLine1.Text);
			else
				row["S1FlowLine"] = System.DBNull.Value;
			row["S1Bottom"] = Convert.ToDouble(txtBottom1.Text);
			row["S2Label"] = txtStructureNo2.Text;
			if (txtTop2.Text.Trim().Length > 0) 
				row["S2Top"] = Convert.ToDouble(txtTop2.Text);
			else
				row["S2Top"] = System.DBNull.Value;
			if (txtFlowLine2.Text.Trim().Length > 0) 
				row["S2FlowLine"] = Convert.ToDouble(txtFlowLine2.Text);
			else
				row["S2FlowLine"] = System.DBNull.Value;
			row["S2Bottom"] = Convert.ToDouble(txtBottom2.Text);
			// Stores the combo box text, which is the DisplayValue shown for the selected type.
			// ChangeDrainageRun later compares it with each PipeTypeList entry's ToString.
			row["PipeType"] = cboType.Text;
			row["PipeSize"] = Convert.ToDouble(cboSize.Text);
			row["PipeLength"] = Convert.ToDouble(txtLength.Text);
			row.EndEdit();
                                  
			// Update the list box display.
			listBoxPipeRuns.Items[listBoxPipeRuns.SelectedIndex] = runTitle;
			// The list item text above was replaced in place, so DrainageRunIDs stays aligned;
			// enabling the list ends the edit lock.
			this.SaveChangesFlag = true;
			listBoxPipeRuns.Enabled = true;
			btnNew.Enabled = true;
		}


		/// <summary>
		/// Discards edits by reloading the selected run from the table. ChangeDrainageRun runs here
		/// with ListBoxChange false, so its Text assignments disable the list again, and the two
		/// lines after it enable the controls once more.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Just reload the currently selected pipe run.
			ChangeDrainageRun();
			// Must follow ChangeDrainageRun, whose reload just disabled these.
			listBoxPipeRuns.Enabled = true;
			btnNew.Enabled = true;
		}


		private void txtPlotLabel_TextChanged(object sender, System.EventArgs e)
		{
			// Every editable control uses this rule: a change made while no list selection is
			// loading counts as a user edit. The list and New button then stay disabled until
			// Save, Cancel or Delete.
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtFINNo_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtStructureNo1_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtTop1_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtFlowLine1_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtBottom1_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtStructureNo2_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtTop2_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtFlowLine2_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtBottom2_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void txtLength_TextChanged(object sender, System.EventArgs e)
		{
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}


		private void cboSize_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Size changes follow the same edit rule as the text boxes.
			if (!ListBoxChange) 
			{
				listBoxPipeRuns.Enabled = false;
				btnNew.Enabled = false;
			}
		}

		/// <summary>
		/// Handle messages sent by Microstation.
		/// </summary>

		internal string Messenger_MessageReceivedEvent(string message_data)
		{
			// Dispatches a host message of the form "Name" or "Name:args", split at the first
			// colon so XML arguments may contain colons. Example:
			// "Top1Text:<SelectText>...</SelectText>" gives the name Top1Text with the XML as its
			// arguments. Every branch returns an empty string, and unknown names are ignored.
			string strCommandName = "";
			string strCommandArgs = "";
			int intIndex = message_data.IndexOf(":");
			if (intIndex >= 0) 
			{
				// Everything after the first colon, colons included, becomes the argument text.
				strCommandName = message_data.Substring(0,intIndex);
				strCommandArgs = message_data.Substring(intIndex+1);
			} 
			else 
			{
				// With no colon the whole message is the name and the arguments stay empty.
				strCommandName = message_data;
			}

			// Close Microstation.
			if (strCommandName == "CloseApplication") 
			{
				// Set before Close, so Drainage_Closing skips the save prompt and the host
				// shutdown request this time.
				AllowClose = true;
				Close();
				return "";
			} 
			
			// User started a new file in Microstation (i.e. New MicroStation IGDS File).
			if (strCommandName == "SystemEvent_NewDesignFile") 
			{
				// Close the current XS file.
				EventArgs e = new System.EventArgs();
				// Runs the normal File Close path, so unsaved changes still bring up the save
				// prompt before the data is cleared.
				mnuFileClose_Click(this, e);
				return "";
			} 
			
			// Process user selected structure 1 text.
			if (strCommandName == "StructureNo1Text") 
			{
				// Structure numbers keep the picked text as it is; elevation and length fields
				// pass it through ExtractNumericText.
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				string strText = XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text");
				txtStructureNo1.Text = strText;
				return "";
			}		
			
			// Process user selected top 1 text.
			if (strCommandName == "Top1Text") 
			{
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				// Example: picked text "TOP 102.50" gives "102.5", and text with no number gives
				// "0".
				string strText = ExtractNumericText(XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text"));
				txtTop1.Text = strText;
				return "";
			}		
			
			// Process user selected flow line 1 text.
			if (strCommandName == "FlowLine1Text") 
			{
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				string strText = ExtractNumericText(XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text"));
				txtFlowLine1.Text = strText;
				return "";
			}		
			
			// Process user selected bottom 1 text.
			if (strCommandName == "Bottom1Text") 
			{
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				string strText = ExtractNumericText(XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text"));
				txtBottom1.Text = strText;
				return "";
			}		

			// Process user selected measurement from structure 1's cross section.
			if (strCommandName == "MeasureStruct1Bottom") 
			{
				// if nothing is displayed, then stop.
				if (Structure1IDs.Count == 0) return "";
				// Needs a structure 1 cross section selected within range, its DrainageStructures
				// row, a non-negative XSCELLID and a ReferenceElements row for that cell. If any
				// link is missing, the command ends without changing the text box.
				if (Structure1Index > Structure1IDs.Count || Structure1Index < 1) return "";
			
				// Find the entry.
				int id = Convert.ToInt32(Structure1IDs[Structure1Index - 1].ToString());
				DataView findID = new DataView(App.XsDataSet.Tables["DrainageStructures"]);
				findID.RowFilter = "ID = '" + id.ToString() + "'";
				if (findID.Count < 1) return "";

				// Extract the XS.
				int xsCellID = Convert.ToInt32(findID[0]["XSCELLID"].ToString());
				// A negative cell ID means no cross-section cell is linked.
				if (xsCellID < 0) return "";
				DataView findRef = new DataView(App.XsDataSet.Tables["ReferenceElements"]);
				findRef.RowFilter = "XSCell_ID = '" + xsCellID.ToString() + "'";
				if (findRef.Count < 1) return "";

				// Build return.
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				double measureY = XmlHelper.GetAttributeDoubleValue(xmlDoc,"/SelectLine/PointData/Point[@order='1']","y",0);
				double refY = Convert.ToDouble(findRef[0]["ElevationStart_y"].ToString());
				double refValue = Convert.ToDouble(findRef[0]["ElevationValue"].ToString());
				// The drawing offset becomes an elevation difference when divided by the ratio.
				// Example: refY 500, measureY 480 and ratio 2 give 10, so with a reference
				// elevation of 102.5 the bottom is 92.5.
				double refVerticalDiff = Math.Abs((double)(refY - measureY)) / this.App.XsRatioValue;
				double bottomValue = 0;
				// A pick at or below the reference point lowers the elevation by that amount; a
				// pick above it raises it.
				if (refY >= measureY) 
				{
					bottomValue = refValue - refVerticalDiff;
				} 
				else
				{
					bottomValue = refValue + refVerticalDiff;
				}
				// The result overwrites whatever Bottom value was typed or picked before.
				txtBottom1.Text = bottomValue.ToString();
				return "";
			}		

			// Process user selected structure 2 text.
			if (strCommandName == "StructureNo2Text") 
			{
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				string strText = XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text");
				txtStructureNo2.Text = strText;
				return "";
			}		
			
			// Process user selected top 2 text.
			if (strCommandName == "Top2Text") 
			{
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				string strText = ExtractNumericText(XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text"));
				txtTop2.Text = strText;
				return "";
			}		
			
			// Process user selected flow line 2 text.
			if (strCommandName == "FlowLine2Text") 
			{
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				string strText = ExtractNumericText(XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text"));
				txtFlowLine2.Text = strText;
				return "";
			}		
			
			// Process user selected bottom 2 text.
			if (strCommandName == "Bottom2Text") 
			{
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				string strText = ExtractNumericText(XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text"));
				txtBottom2.Text = strText;
				return "";
			}		

			// Process user selected measurement from structure 2's cross section.
			if (strCommandName == "MeasureStruct2Bottom") 
			{
				// if nothing is displayed, then stop.
				if (Structure2IDs.Count == 0) return "";
				// Same lookup and ratio arithmetic as the structure 1 branch, using the structure
				// 2 list and index.
				if (Structure2Index > Structure2IDs.Count || Structure2Index < 1) return "";
			
				// Find the entry.
				int id = Convert.ToInt32(Structure2IDs[Structure2Index - 1].ToString());
				DataView findID = new DataView(App.XsDataSet.Tables["DrainageStructures"]);
				findID.RowFilter = "ID = '" + id.ToString() + "'";
				if (findID.Count < 1) return "";

				// Extract the XS.
				int xsCellID = Convert.ToInt32(findID[0]["XSCELLID"].ToString());
				if (xsCellID < 0) return "";
				DataView findRef = new DataView(App.XsDataSet.Tables["ReferenceElements"]);
				findRef.RowFilter = "XSCell_ID = '" + xsCellID.ToString() + "'";
				if (findRef.Count < 1) return "";

				// Build return.
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				double measureY = XmlHelper.GetAttributeDoubleValue(xmlDoc,"/SelectLine/PointData/Point[@order='1']","y",0);
				double refY = Convert.ToDouble(findRef[0]["ElevationStart_y"].ToString());
				double refValue = Convert.ToDouble(findRef[0]["ElevationValue"].ToString());
				double refVerticalDiff = Math.Abs((double)(refY - measureY)) / this.App.XsRatioValue;
				double bottomValue = 0;
				if (refY >= measureY) 
				{
					bottomValue = refValue - refVerticalDiff;
				} 
				else
				{
					bottomValue = refValue + refVerticalDiff;
				}
				txtBottom2.Text = bottomValue.ToString();
				return "";
			}		
			
			// Process user selected length text.
			if (strCommandName == "LengthText") 
			{
				// Length text goes through the same numeric extraction as the elevations.
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strCommandArgs);
				string strText = ExtractNumericText(XmlHelper.GetInnerText(xmlDoc, "/SelectText/Text"));
				txtLength.Text = strText;
				return "";
			}		

			// Unrecognised names are ignored with the same empty reply.
			return "";
		}





        /// <summary>
        /// Clear all the listings and data values to allow for a new input/viewing session.
        /// </summary>
        private void ClearTables()
        {
            // Initialize the Xs application storage.
            App.XsDataSet = new DataSet("XSData");

            // Define the data set operations methods.
            DataSetMethods = new XsDataSetMethods(App);
            // Replaces App.XsDataSet with a new, empty set. Anything still holding the old
            // DataSet, or a DataView on it, no longer sees current data.
            DataSetMethods.BuildXSCellsTable();
            DataSetMethods.BuildPipeRunsTable();
            DataSetMethods.BuildDrainageStructuresTable();
            DataSetMethods.BuildReferenceElementsTable();
            DataSetMethods.BuildDrainageStormDrainSpreadsheetTable();
            DataSetMethods.BuildAlignmentsTable();
            DataSetMethods.BuildAlignmentPointsTable();
            DataSetMethods.DefineAlignmentPointsRelation();
            DataSetMethods.DefineReferenceElementsRelation();

            // Link to the Run Names list box.
            this.DrainageRunIDs.Clear();
            // The ID lists are cleared in place and all three indexes return to 0, meaning nothing
            // selected.
            this.PipeInfoIDs.Clear();
            this.Structure1IDs.Clear();
            this.Structure2IDs.Clear();
            Structure1Index = 0;
            Structure2Index = 0;
            PipeInfoIndex = 0;

            // Link to the PipeRuns information.
            this.txtFINNo.Text = this.Peltelin_Fin;
            // Each Text assignment raises its change handler, which disables the list and New
            // button because ListBoxChange is false; the last two lines enable them again.
            this.txtPlotLabel.Text = "";
            this.cboType.Text = "";
            this.cboSize.Text = "";
            this.txtLength.Text = "";
            this.txtStructureNo1.Text = "";
            this.txtTop1.Text = "";
            this.txtFlowLine1.Text = "";
            this.txtBottom1.Text = "";
            this.txtStructureNo2.Text = "";
            this.txtTop2.Text = "";
            this.txtFlowLine2.Text = "";
            this.txtBottom2.Text = "";
            // Clearing the items also drops the selection, so no run stays selected against the
            // emptied ID list.
            this.listBoxPipeRuns.Items.Clear();
            listBoxPipeRuns.Enabled = true;
            btnNew.Enabled = true;
        }


        /// <summary>
        /// Updates the display form controls. Called when initializing the form.
        /// </summary>
        private void ChangeDrainageRun()
		{
			// Exit if no rows are loaded.
			if (DrainageRunIDs.Count == 0) return;
			// Returns early unless a selected index also exists in DrainageRunIDs. Callers include
			// list selection changes and Cancel.
			if (listBoxPipeRuns.SelectedIndex < 0) return;
			if (listBoxPipeRuns.SelectedIndex >= DrainageRunIDs.Count) return;

			// Find the currently selected PipeRuns element in the PipeRuns table.
			DataView findRunLabel = new DataView(App.XsDataSet.Tables["PipeRuns"]);
			findRunLabel.RowFilter = "ID = '" + DrainageRunIDs[listBoxPipeRuns.SelectedIndex].ToString() + "'";
			// A stale ID with no row leaves the controls as they were.
			if (findRunLabel.Count < 1) return;

			txtFINNo.Text = findRunLabel[0]["FIN"].ToString();
			txtPlotLabel.Text = findRunLabel[0]["PlotLabel"].ToString();
			
			int intIndex = 0;
			// Falls back to the first pipe type when no entry's ToString equals the stored
			// PipeType.
			for (int index = 0; index < PipeTypeList.Count; index++)
			{
				if (PipeTypeList[index].ToString() == findRunLabel[0]["PipeType"].ToString()) 
				{
					intIndex = index;
					break;
				}
			}
			// Setting the type first fires cboPipeType_SelectedIndexChanged, which reloads the
			// size list. The stored size text is applied afterwards, so that reload does not come
			// after it.
			cboType.SelectedIndex = intIndex;

			cboSize.Text = findRunLabel[0]["PipeSize"].ToString();
			txtLength.Text = findRunLabel[0]["PipeLength"].ToString();
			txtStructureNo1.Text = findRunLabel[0]["S1Label"].ToString();
			// DBNull columns convert to empty strings, so Top or Flow Line values that btnSave
			// stored as blank come back blank.
			txtTop1.Text = findRunLabel[0]["S1Top"].ToString();
			txtFlowLine1.Text = findRunLabel[0]["S1FlowLine"].ToString();
			txtBottom1.Text = findRunLabel[0]["S1Bottom"].ToString();
			txtStructureNo2.Text = findRunLabel[0]["S2Label"].ToString();
			txtTop2.Text = findRunLabel[0]["S2Top"].ToString();
			txtFlowLine2.Text = findRunLabel[0]["S2FlowLine"].ToString();
			txtBottom2.Text = findRunLabel[0]["S2Bottom"].ToString();

			// Display the colored selected range for the run.
			string strFilepath = findRunLabel[0]["RelativeFilepath"].ToString();
			// The file path and model name select the design file the host opens.
			string strDesignfile = findRunLabel[0]["ModelName"].ToString();
			string strResult = "";
			XmlDocument xmlDoc;
			XmlNode xmlNode;
			XmlNode xmlChild1, xmlChild2;
			XmlNode xmlChild3, xmlChild4;
			XmlNode xmlChild5;
			// The host view moves only on the Pipe Run tab with Zoom To Pipe checked; the other
			// tabs move it through their ChangeSelected methods.
			if (this.tabControl1.SelectedIndex == 0 && this.chkZoomToPipe.Checked == true)
			{
				// The design file reference is sent as RelativeFilepath and ModelName joined by
				// '?'.
				App.SendMessage("DrainageCMD:OpenMicroStationDesignFile:" + strFilepath + "?" + strDesignfile);

				// Fit the screen using the master coordinates.
				double x1 = Convert.ToDouble(findRunLabel[0]["PipeMasterStart_x"].ToString());
				// The master start and end points frame the view; BuildPipeRangeXML pads them by
				// 10 units.
				double y1 = Convert.ToDouble(findRunLabel[0]["PipeMasterStart_y"].ToString());
				double z1 = Convert.ToDouble(findRunLabel[0]["PipeMasterStart_z"].ToString());
				double x2 = Convert.ToDouble(findRunLabel[0]["PipeMasterEnd_x"].ToString());
				double y2 = Convert.ToDouble(findRunLabel[0]["PipeMasterEnd_y"].ToString());
				double z2 = Convert.ToDouble(findRunLabel[0]["PipeMasterEnd_z"].ToString());
				string strPipeRangeXML = BuildPipeRangeXML(x1, y1, z1, x2, y2, z2);
				App.SendMessage("FitViewXSRange:" + strPipeRangeXML);

				// Color the Drainage Line.
				strResult = "<LineStringData></LineStringData>";
				xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(strResult);
				xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
				xmlNode.RemoveAll();
				XmlHelper.AppendAttribute(xmlNode, "type", "DRAINAGELINE");
				XmlHelper.AppendAttribute(xmlNode, "color", this.DrainageLineColor);
				XmlHelper.AppendAttribute(xmlNode, "weight", this.DrainageLineWeight);

				// Draw the range box.
				xmlChild1 = XmlHelper.CreateChildNode(xmlNode, "Point");
				// Two points form the drainage line from the pipe's internal start to its internal
				// end.
				XmlHelper.AppendAttribute(xmlChild1, "order", "1");
				XmlHelper.AppendAttribute(xmlChild1, "x", findRunLabel[0]["PipeInternalStart_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "y", findRunLabel[0]["PipeInternalStart_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "z", findRunLabel[0]["PipeInternalStart_z"].ToString());
				xmlChild2 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild2, "order", "2");
				XmlHelper.AppendAttribute(xmlChild2, "x", findRunLabel[0]["PipeInternalEnd_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "y", findRunLabel[0]["PipeInternalEnd_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "z", findRunLabel[0]["PipeInternalEnd_z"].ToString());
				// The finished XML is sent as the argument text after the command prefix.
				App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());

				// Color Structure 1.
				xmlDoc.LoadXml(strResult);
				xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
				xmlNode.RemoveAll();
				XmlHelper.AppendAttribute(xmlNode, "type", "STRUCTURE1");
				XmlHelper.AppendAttribute(xmlNode, "color", this.Structure1Color);
				XmlHelper.AppendAttribute(xmlNode, "weight", this.Structure1Weight);

				// Draw the range box.
				xmlChild1 = XmlHelper.CreateChildNode(xmlNode, "Point");
				// Five points trace a closed rectangle from the low and high range corners, all at
				// the low z. Example: low (0,0) and high (4,3) give (0,0), (0,3), (4,3), (4,0) and
				// back to (0,0).
				XmlHelper.AppendAttribute(xmlChild1, "order", "1");
				XmlHelper.AppendAttribute(xmlChild1, "x", findRunLabel[0]["S1InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "y", findRunLabel[0]["S1InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "z", findRunLabel[0]["S1InternalRangeLow_z"].ToString());
				xmlChild2 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild2, "order", "2");
				XmlHelper.AppendAttribute(xmlChild2, "x", findRunLabel[0]["S1InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "y", findRunLabel[0]["S1InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "z", findRunLabel[0]["S1InternalRangeLow_z"].ToString());
				xmlChild3 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild3, "order", "3");
				XmlHelper.AppendAttribute(xmlChild3, "x", findRunLabel[0]["S1InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "y", findRunLabel[0]["S1InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "z", findRunLabel[0]["S1InternalRangeLow_z"].ToString());
				xmlChild4 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild4, "order", "4");
				XmlHelper.AppendAttribute(xmlChild4, "x", findRunLabel[0]["S1InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "y", findRunLabel[0]["S1InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "z", findRunLabel[0]["S1InternalRangeLow_z"].ToString());
				xmlChild5 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild5, "order", "5");
				XmlHelper.AppendAttribute(xmlChild5, "x", findRunLabel[0]["S1InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "y", findRunLabel[0]["S1InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "z", findRunLabel[0]["S1InternalRangeLow_z"].ToString());
				// Structure 1's box is sent before structure 2's template is reloaded.
				App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());

				// Color Structure 2.
				xmlDoc.LoadXml(strResult);
				xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
				xmlNode.RemoveAll();
				XmlHelper.AppendAttribute(xmlNode, "type", "STRUCTURE2");
				XmlHelper.AppendAttribute(xmlNode, "color", this.Structure2Color);
				XmlHelper.AppendAttribute(xmlNode, "weight", this.Structure2Weight);

				// Draw the range box.
				xmlChild1 = XmlHelper.CreateChildNode(xmlNode, "Point");
				// The same five-point closed rectangle, for structure 2's internal range.
				XmlHelper.AppendAttribute(xmlChild1, "order", "1");
				XmlHelper.AppendAttribute(xmlChild1, "x", findRunLabel[0]["S2InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "y", findRunLabel[0]["S2InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "z", findRunLabel[0]["S2InternalRangeLow_z"].ToString());
				xmlChild2 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild2, "order", "2");
				XmlHelper.AppendAttribute(xmlChild2, "x", findRunLabel[0]["S2InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "y", findRunLabel[0]["S2InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "z", findRunLabel[0]["S2InternalRangeLow_z"].ToString());
				xmlChild3 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild3, "order", "3");
				XmlHelper.AppendAttribute(xmlChild3, "x", findRunLabel[0]["S2InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "y", findRunLabel[0]["S2InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "z", findRunLabel[0]["S2InternalRangeLow_z"].ToString());
				xmlChild4 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild4, "order", "4");
				XmlHelper.AppendAttribute(xmlChild4, "x", findRunLabel[0]["S2InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "y", findRunLabel[0]["S2InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "z", findRunLabel[0]["S2InternalRangeLow_z"].ToString());
				xmlChild5 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild5, "order", "5");
				XmlHelper.AppendAttribute(xmlChild5, "x", findRunLabel[0]["S2InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "y", findRunLabel[0]["S2InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "z", findRunLabel[0]["S2InternalRangeLow_z"].ToString());
				App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());
			}

			// Update the Structure 1 data and return if not found.
			Structure1Index = 0;
			// Rebuilds the structure 1 list from StructuresXS rows whose TextValue equals the
			// Structure Number text after CleanRowFilter. The index becomes 1 when any row
			// matches; otherwise it stays 0 and ChangeSelectedStructure1 only disables its
			// buttons.
			Structure1IDs.Clear();
			DataView viewForStructures = new DataView(App.XsDataSet.Tables["DrainageStructures"]);
			viewForStructures.RowFilter = "TextValue = '" + App.FormatMethods.CleanRowFilter(this.txtStructureNo1.Text) + "' AND DrawingType = 'StructuresXS'";
			if (viewForStructures.Count > 0) 
			{
				// Starting at 1 shows the first match, such as "1 of 3".
				Structure1Index = 1;
				for (int index = 0; index < viewForStructures.Count; index++)
				{
					Structure1IDs.Add(viewForStructures[index]["ID"].ToString());
				}
			}
			// Redraws only when the Structure 1 tab is showing; otherwise it just refreshes the
			// counter.
			ChangeSelectedStructure1();

			// Update the Structure 2 data and return if not found.
			Structure2Index = 0;
			Structure2IDs.Clear();
			// The same view is reused; assigning RowFilter again replaces the earlier filter.
			viewForStructures.RowFilter = "TextValue = '" + App.FormatMethods.CleanRowFilter(this.txtStructureNo2.Text) + "' AND DrawingType = 'StructuresXS'";
			if (viewForStructures.Count > 0) 
			{
				Structure2Index = 1;
				for (int index = 0; index < viewForStructures.Count; index++)
				{
					Structure2IDs.Add(viewForStructures[index]["ID"].ToString());
				}
			}
			ChangeSelectedStructure2();

			// Update the PipeInfo data and return if not found.
			PipeInfoIndex = 0;
			PipeInfoIDs.Clear();
			// Summary sheets match either structure number, for example "S12" or "S14", so one
			// list can hold sheets for both ends of the run.
			viewForStructures.RowFilter = "(TextValue = '" + App.FormatMethods.CleanRowFilter(this.txtStructureNo1.Text) + "' OR " +
										  "TextValue = '" + App.FormatMethods.CleanRowFilter(this.txtStructureNo2.Text) + "') AND " +
				                          "DrawingType = 'SummarySheet'"; 
			if (viewForStructures.Count > 0) 
			{
				PipeInfoIndex = 1;
				for (int index = 0; index < viewForStructures.Count; index++)
				{
					PipeInfoIDs.Add(viewForStructures[index]["ID"].ToString());
				}
			}
			// Called last, after both structure lists are rebuilt.
			ChangeSelectedPipeInfoSummary();
		}


        /// <summary>
        /// Update the structure 1 information. Called from form load and a change of button click.
        /// </summary>
        private void ChangeSelectedStructure1()
		{
			// Disable next and previous buttons.
			btnPreviousStruct1.Enabled = false;
			// Both buttons start disabled, so any early return below leaves navigation off.
			btnNextStruct1.Enabled = false;

			// if nothing is displayed, then stop.
			if (Structure1IDs.Count == 0) return;
			// The index must lie in 1 to Count; the ArrayList is zero-based, hence Structure1Index
			// - 1 below.
			if (Structure1Index > Structure1IDs.Count || Structure1Index < 1) return;

			// Color the element.
			string strResult = "<LineStringData></LineStringData>";
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml(strResult);
			XmlNode xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
			xmlNode.RemoveAll();
			XmlHelper.AppendAttribute(xmlNode, "type", "STRUCTURE1");
			XmlHelper.AppendAttribute(xmlNode, "color", this.Structure1Color);
			XmlHelper.AppendAttribute(xmlNode, "weight", this.Structure1Weight);
			// A STRUCTURE1 highlight with colour and weight but no points is sent first, even when
			// the tab is not showing.
			App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());

			// Find the entry.
			int id = Convert.ToInt32(Structure1IDs[Structure1Index - 1].ToString());
			DataView findID = new DataView(App.XsDataSet.Tables["DrainageStructures"]);
			findID.RowFilter = "ID = '" + id.ToString() + "'";
			// No counter update if the stored ID has no row.
			if (findID.Count < 1) return;

			// Update the prompt
			this.lblStructure1Count.Text = Structure1Index.ToString() + " of " + Structure1IDs.Count.ToString();
			if (Structure1Index > 1) 
				btnPreviousStruct1.Enabled = true;

			if (Structure1Index < Structure1IDs.Count) 
				btnNextStruct1.Enabled = true;

			// The design file, view and highlights change only while the Structure 1 tab is
			// showing.
			if (this.tabControl1.SelectedIndex == 1)
			{
				string strFilepath = findID[0]["RelativeFilepath"].ToString();
				string strDesignfile = findID[0]["ModelName"].ToString();
				// Opens the design file that holds this structure's cross section.
				App.SendMessage("DrainageCMD:OpenMicroStationDesignFile:" + strFilepath + "?" + strDesignfile);

				// Fit the screen using the master coordinates.
				double x = Convert.ToDouble(findID[0]["MasterRangeLow_x"].ToString());
				double y = Convert.ToDouble(findID[0]["MasterRangeLow_y"].ToString());
				double z = Convert.ToDouble(findID[0]["MasterRangeLow_z"].ToString());
				// FitScreenToStructure frames an area anchored on the range's low corner.
				this.FitScreenToStructure(x, y, z);

				// Add the pipe run to the display.
				DataView viewPipeRuns = new DataView(App.XsDataSet.Tables["PipeRuns"]);
				// Looks up the run through the list box selection, so a run must be selected when
				// this tab is shown.
				viewPipeRuns.RowFilter = "ID = '" + this.DrainageRunIDs[listBoxPipeRuns.SelectedIndex].ToString() + "'";
				if (viewPipeRuns.Count > 0) 
				{
					// Color the Drainage Line.
					string strResult2 = "<LineStringData></LineStringData>";
					XmlDocument xmlDoc2 = new XmlDocument();
					xmlDoc2.LoadXml(strResult2);
					XmlNode xmlNode2 = xmlDoc2.SelectSingleNode("./LineStringData");
					xmlNode2.RemoveAll();
					XmlHelper.AppendAttribute(xmlNode2, "type", "DRAINAGELINE");
					XmlHelper.AppendAttribute(xmlNode2, "color", this.DrainageLineColor);
					XmlHelper.AppendAttribute(xmlNode2, "weight", this.DrainageLineWeight);
					// Sent before any points are added, as an attribute-only DRAINAGELINE message.
					App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc2.OuterXml.ToString());

					// Fit the view box using internal coordinates.
					try
					{
						// If any pipe coordinate fails to convert, the auxiliary fit and the pipe
						// highlight are skipped without a message; the structure box below is
						// still drawn.
						double x1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_x"].ToString());
						double y1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_y"].ToString());
						double z1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_z"].ToString());
						double x2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_x"].ToString());
						double y2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_y"].ToString());
						double z2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_z"].ToString());
						string strPipeRangeXML = BuildPipeRangeXML(x1, y1, z1, x2, y2, z2);
				
						string strAttachment = viewPipeRuns[0]["RelativeFilepath"].ToString();
						string strRunXML = "<PipeRun filename='" + strAttachment + "' >";
						strRunXML += strPipeRangeXML;
						strRunXML += "</PipeRun>";
					    // The PipeRun wrapper names the run's RelativeFilepath, with the padded
					    // box from BuildPipeRangeXML inside it.
					    App.SendMessage("DrainageCMD:FitAuxiliaryView:" + strRunXML);

						// Color the pipe between its end points.
						XmlNode xmlChildNode = XmlHelper.CreateChildNode(xmlNode2, "Point");
						// Points go into xmlNode2, whose attribute-only message was already sent,
						// and the line, now with two points, is sent again.
						XmlHelper.AppendAttribute(xmlChildNode, "order", "1");
						XmlHelper.AppendAttribute(xmlChildNode, "x", x1.ToString());
						XmlHelper.AppendAttribute(xmlChildNode, "y", y1.ToString());
						XmlHelper.AppendAttribute(xmlChildNode, "z", z1.ToString());
						XmlNode xmlChildNode2 = XmlHelper.CreateChildNode(xmlNode2, "Point");
						XmlHelper.AppendAttribute(xmlChildNode2, "order", "2");
						XmlHelper.AppendAttribute(xmlChildNode2, "x", x2.ToString());
						XmlHelper.AppendAttribute(xmlChildNode2, "y", y2.ToString());
						XmlHelper.AppendAttribute(xmlChildNode2, "z", z2.ToString());
						// The pipe is highlighted between its unpadded internal end points.
						App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc2.OuterXml.ToString());
					}
					catch {}
				}

				// Draw the range box bounding lines.
				xmlDoc.LoadXml(strResult);
				// xmlDoc is reloaded from the template, replacing the earlier STRUCTURE1 message
				// that had no points, to carry the five-point box of this structure's internal
				// range.
				xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
				xmlNode.RemoveAll();
				XmlHelper.AppendAttribute(xmlNode, "type", "STRUCTURE1");
				XmlHelper.AppendAttribute(xmlNode, "color", this.Structure1Color);
				XmlHelper.AppendAttribute(xmlNode, "weight", this.Structure1Weight);
				XmlNode xmlChild1 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild1, "order", "1");
				XmlHelper.AppendAttribute(xmlChild1, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild2 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild2, "order", "2");
				XmlHelper.AppendAttribute(xmlChild2, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "y", findID[0]["InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild3 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild3, "order", "3");
				XmlHelper.AppendAttribute(xmlChild3, "x", findID[0]["InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "y", findID[0]["InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild4 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild4, "order", "4");
				XmlHelper.AppendAttribute(xmlChild4, "x", findID[0]["InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild5 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild5, "order", "5");
				XmlHelper.AppendAttribute(xmlChild5, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "z", findID[0]["InternalRangeLow_z"].ToString());
				// The same closed low-high rectangle layout used for the run's structure boxes.
				App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());
			}
		}


		/// <summary>
		/// Update the structure 2 information.  Called from form load and a change of button click.
		/// </summary>
		private void ChangeSelectedStructure2()
		{
			// Disable next and previous buttons.
			btnPreviousStruct2.Enabled = false;
			// Mirrors ChangeSelectedStructure1 for the Structure 2 tab, except that no drainage
			// line highlight is sent, only the auxiliary view fit.
			btnNextStruct2.Enabled = false;

			// if nothing is displayed, then stop.
			if (Structure2IDs.Count == 0) return;
			if (Structure2Index > Structure2IDs.Count || Structure2Index < 1) return;

			// Color the element.
			string strResult = "<LineStringData></LineStringData>";
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml(strResult);
			XmlNode xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
			xmlNode.RemoveAll();
			XmlHelper.AppendAttribute(xmlNode, "type", "STRUCTURE2");
			XmlHelper.AppendAttribute(xmlNode, "color", this.Structure2Color);
			XmlHelper.AppendAttribute(xmlNode, "weight", this.Structure2Weight);
			App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());

			// Find the entry.
			int id = Convert.ToInt32(Structure2IDs[Structure2Index - 1].ToString());
			DataView findID = new DataView(App.XsDataSet.Tables["DrainageStructures"]);
			findID.RowFilter = "ID = '" + id.ToString() + "'";
			// No counter update if the stored ID has no row.
			if (findID.Count < 1) return;

			// Update the prompt
			this.lblStructure2Count.Text = Structure2Index.ToString() + " of " + Structure2IDs.Count.ToString();
			if (Structure2Index > 1) 
				btnPreviousStruct2.Enabled = true;

			if (Structure2Index < Structure2IDs.Count) 
				btnNextStruct2.Enabled = true;

			// Tab index 2 is Structure 2.
			if (this.tabControl1.SelectedIndex == 2)
			{
				string strFilepath = findID[0]["RelativeFilepath"].ToString();
				string strDesignfile = findID[0]["ModelName"].ToString();
				App.SendMessage("DrainageCMD:OpenMicroStationDesignFile:" + strFilepath + "?" + strDesignfile);

				// Fit the screen using the master coordinates.
				double x = Convert.ToDouble(findID[0]["MasterRangeLow_x"].ToString());
				double y = Convert.ToDouble(findID[0]["MasterRangeLow_y"].ToString());
				double z = Convert.ToDouble(findID[0]["MasterRangeLow_z"].ToString());
				// Uses the same fixed frame offsets as structure 1.
				this.FitScreenToStructure(x, y, z);

				// Add the pipe run to the display.
				DataView viewPipeRuns = new DataView(App.XsDataSet.Tables["PipeRuns"]);
				viewPipeRuns.RowFilter = "ID = '" + this.DrainageRunIDs[listBoxPipeRuns.SelectedIndex].ToString() + "'";
				if (viewPipeRuns.Count > 0) 
				{
					// Any conversion failure skips only the auxiliary view fit.
					try
					{
						// Fit the view box using internal coordinates.
						double x1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_x"].ToString());
						double y1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_y"].ToString());
						double z1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_z"].ToString());
						double x2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_x"].ToString());
						double y2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_y"].ToString());
						double z2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_z"].ToString());
						string strPipeRangeXML = BuildPipeRangeXML(x1, y1, z1, x2, y2, z2);
				
						string strAttachment = viewPipeRuns[0]["RelativeFilepath"].ToString();
						string strRunXML = "<PipeRun filename='" + strAttachment + "' >";
						strRunXML += strPipeRangeXML;
						strRunXML += "</PipeRun>";
						// Sent only when all six coordinates converted.
						App.SendMessage("DrainageCMD:FitAuxiliaryView:" + strRunXML);
					}
					catch {}
				}

				// Draw the range box bounding lines.
				xmlDoc.LoadXml(strResult);
				// The template is reloaded to build the structure 2 range box.
				xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
				xmlNode.RemoveAll();
				XmlHelper.AppendAttribute(xmlNode, "type", "STRUCTURE2");
				XmlHelper.AppendAttribute(xmlNode, "color", this.Structure2Color);
				XmlHelper.AppendAttribute(xmlNode, "weight", this.Structure2Weight);
				XmlNode xmlChild1 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild1, "order", "1");
				XmlHelper.AppendAttribute(xmlChild1, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild2 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild2, "order", "2");
				XmlHelper.AppendAttribute(xmlChild2, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "y", findID[0]["InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild3 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild3, "order", "3");
				XmlHelper.AppendAttribute(xmlChild3, "x", findID[0]["InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "y", findID[0]["InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild4 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild4, "order", "4");
				XmlHelper.AppendAttribute(xmlChild4, "x", findID[0]["InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild5 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild5, "order", "5");
				XmlHelper.AppendAttribute(xmlChild5, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "z", findID[0]["InternalRangeLow_z"].ToString());
				// The box is drawn with structure 2's colour and weight.
				App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());
			}
		}


		/// <summary>
		/// Update the summary sheet information.  Called from form load and a change of button click.
		/// </summary>
		private void ChangeSelectedPipeInfoSummary()
		{
			// Disable next and previous buttons.
			btnPreviousSummary.Enabled = false;
			// Same flow as the structure methods, for summary sheets on tab 3. It draws in the
			// structure 1 colour and weight and frames the view with FitScreenToSummary.
			btnNextSummary.Enabled = false;

			// if nothing is displayed, then stop.
			if (PipeInfoIDs.Count == 0) return;
			// Same one-based range check against PipeInfoIDs.
			if (PipeInfoIndex > PipeInfoIDs.Count || PipeInfoIndex < 1) return;

			// Color the element.
			string strResult = "<LineStringData></LineStringData>";
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml(strResult);
			XmlNode xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
			xmlNode.RemoveAll();
			// Summary sheets reuse the STRUCTURE1 element type with its colour and weight.
			XmlHelper.AppendAttribute(xmlNode, "type", "STRUCTURE1");
			XmlHelper.AppendAttribute(xmlNode, "color", this.Structure1Color);
			XmlHelper.AppendAttribute(xmlNode, "weight", this.Structure1Weight);
			App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());

			// Find the entry.
			int id = Convert.ToInt32(PipeInfoIDs[PipeInfoIndex - 1].ToString());
			DataView findID = new DataView(App.XsDataSet.Tables["DrainageStructures"]);
			findID.RowFilter = "ID = '" + id.ToString() + "'";
			// No counter update if the stored ID has no row.
			if (findID.Count < 1) return;

			// Update the prompt
			this.lblSummaryCount.Text = PipeInfoIndex.ToString() + " of " + PipeInfoIDs.Count.ToString();
			if (PipeInfoIndex > 1) 
				btnPreviousSummary.Enabled = true;

			if (PipeInfoIndex < PipeInfoIDs.Count) 
				btnNextSummary.Enabled = true;

			// Tab index 3 is the Pipe tab, which holds the summary controls.
			if (this.tabControl1.SelectedIndex == 3)
			{
				string strFilepath = findID[0]["RelativeFilepath"].ToString();
				string strDesignfile = findID[0]["ModelName"].ToString();
				App.SendMessage("DrainageCMD:OpenMicroStationDesignFile:" + strFilepath + "?" + strDesignfile);

				// Fit the screen using the master coordinates.
				double x = Convert.ToDouble(findID[0]["MasterRangeLow_x"].ToString());
				double y = Convert.ToDouble(findID[0]["MasterRangeLow_y"].ToString());
				double z = Convert.ToDouble(findID[0]["MasterRangeLow_z"].ToString());
				// Framed from the sheet's low master corner.
				this.FitScreenToSummary(x, y, z);

				// Add the pipe run to the display.
				DataView viewPipeRuns = new DataView(App.XsDataSet.Tables["PipeRuns"]);
				// As on the structure tabs, a run must be selected.
				viewPipeRuns.RowFilter = "ID = '" + this.DrainageRunIDs[listBoxPipeRuns.SelectedIndex].ToString() + "'";
				if (viewPipeRuns.Count > 0) 
				{
					try
					{
						// Fit the view box using internal coordinates.
						double x1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_x"].ToString());
						double y1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_y"].ToString());
						double z1 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalStart_z"].ToString());
						double x2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_x"].ToString());
						double y2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_y"].ToString());
						double z2 = Convert.ToDouble(viewPipeRuns[0]["PipeInternalEnd_z"].ToString());
						string strPipeRangeXML = BuildPipeRangeXML(x1, y1, z1, x2, y2, z2);
				
						string strAttachment = viewPipeRuns[0]["RelativeFilepath"].ToString();
						string strRunXML = "<PipeRun filename='" + strAttachment + "' >";
						strRunXML += strPipeRangeXML;
						strRunXML += "</PipeRun>";
						App.SendMessage("DrainageCMD:FitAuxiliaryView:" + strRunXML);
					}
					catch {}
				}

				// Draw the range box bounding lines.
				xmlDoc.LoadXml(strResult);
				xmlNode = xmlDoc.SelectSingleNode("./LineStringData");
				xmlNode.RemoveAll();
				XmlHelper.AppendAttribute(xmlNode, "type", "STRUCTURE1");
				XmlHelper.AppendAttribute(xmlNode, "color", this.Structure1Color);
				XmlHelper.AppendAttribute(xmlNode, "weight", this.Structure1Weight);
				XmlNode xmlChild1 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild1, "order", "1");
				XmlHelper.AppendAttribute(xmlChild1, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild1, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild2 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild2, "order", "2");
				XmlHelper.AppendAttribute(xmlChild2, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "y", findID[0]["InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild2, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild3 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild3, "order", "3");
				XmlHelper.AppendAttribute(xmlChild3, "x", findID[0]["InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "y", findID[0]["InternalRangeHigh_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild3, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild4 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild4, "order", "4");
				XmlHelper.AppendAttribute(xmlChild4, "x", findID[0]["InternalRangeHigh_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild4, "z", findID[0]["InternalRangeLow_z"].ToString());
				XmlNode xmlChild5 = XmlHelper.CreateChildNode(xmlNode, "Point");
				XmlHelper.AppendAttribute(xmlChild5, "order", "5");
				XmlHelper.AppendAttribute(xmlChild5, "x", findID[0]["InternalRangeLow_x"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "y", findID[0]["InternalRangeLow_y"].ToString());
				XmlHelper.AppendAttribute(xmlChild5, "z", findID[0]["InternalRangeLow_z"].ToString());
				// The sheet's range box is drawn last, after the auxiliary fit.
				App.SendMessage("DrainageCMD:DisplayHighlightedElement:" + xmlDoc.OuterXml.ToString());
			}
		}




        /// <summary>
        /// Build an XML string with the vertices for a range the size of the pipe.
        /// </summary>
        /// <param name="x1">X-coordinate of first point along the pipe run.</param>
        /// <param name="y1">Y-coordinate of first point along the pipe run.</param>
        /// <param name="z1">Z-coordinate of first point along the pipe run.</param>
        /// <param name="x2">X-coordinate of last point along the pipe run.</param>
        /// <param name="y2">Y-coordinate of last point along the pipe run.</param>
        /// <param name="z2">Z-coordinate of last point along the pipe run.</param>
        /// <returns>An XML string of the shape of the pipe.</returns>
        private string BuildPipeRangeXML(double x1, double y1, double z1, double x2, double y2, double z2)
		{
			// Find the lower left corner.
			double low_x;
			// Pads the pipe's bounding box by 10 units on every side. Example: (100,200) to
			// (150,180) gives x from 90 to 160 and y from 170 to 210.
			if (x1 <= x2)
			{
				low_x = x1 - 10;
			}
			else
			{
				low_x = x2 - 10;
			}
			double high_y;
			// The larger y plus 10 gives the top edge.
			if (y1 >= y2)
			{
                high_y = y1 + 10;
			}
			else
			{
                high_y = y2 + 10;
			}

			// Calculate all the corners.
			double lower_left_x = low_x;
			double lower_left_y;
			// The smaller y minus 10 gives the bottom edge.
			if (y1 >= y2)
			{
				lower_left_y = y2 - 10;
			}
			else
			{
				lower_left_y = y1 - 10;
			}
			double lower_right_x;
			if (x1 <= x2)
			{
				lower_right_x = x2 + 10;
			}
			else
			{
				lower_right_x = x1 + 10;
			}
			// Shared corners are copied so the box stays square to the axes.
			double lower_right_y = lower_left_y;
			double upper_right_x = lower_right_x;
			double upper_right_y = high_y;
			// Only z1 is used, so all four corners sit at the start point's elevation.
			string strZValue = z1.ToString();

			// Corners are listed upper left, lower left, lower right, upper right; the box is not
			// closed back to the first point.
			string strResultXML =     "<Vertices>";
			strResultXML +=				"<Point order='1' x='"+ low_x.ToString() +"' y='"+ high_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='2' x='"+ lower_left_x.ToString() +"' y='"+ lower_left_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='3' x='"+ lower_right_x.ToString() +"' y='"+ lower_right_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='4' x='"+ upper_right_x.ToString() +"' y='"+ upper_right_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=			"</Vertices>";

			// The string is built without an XML writer; numbers use the current culture's
			// ToString.
			return strResultXML;
		}


		/// <summary>
		/// Build an XML string with the vertices for a range the size of the pipe.
		/// </summary>
		private string BuildPipeRangeXML2(double x1, double y1, double z1, double x2, double y2, double z2)
		{
			// Find the lower left corner.
			double low_x;
			// Same four-corner order as BuildPipeRangeXML but with the exact bounding box and no
			// padding: (100,200) to (150,180) gives x from 100 to 150 and y from 180 to 200.
			if (x1 <= x2)
			{
				low_x = x1;
			}
			else
			{
				low_x = x2;
			}
			double high_y;
			if (y1 >= y2)
			{
				high_y = y1;
			}
			else
			{
				high_y = y2;
			}

			// Calculate all the corners.
			double lower_left_x = low_x;
			double lower_left_y;
			if (y1 >= y2)
			{
				lower_left_y = y2;
			}
			else
			{
				lower_left_y = y1;
			}
			double lower_right_x;
			if (x1 <= x2)
			{
				lower_right_x = x2;
			}
			else
			{
				lower_right_x = x1;
			}
			double lower_right_y = lower_left_y;
			double upper_right_x = lower_right_x;
			double upper_right_y = high_y;
			string strZValue = z1.ToString();

			string strResultXML =     "<Vertices>";
			strResultXML +=				"<Point order='1' x='"+ low_x.ToString() +"' y='"+ high_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='2' x='"+ lower_left_x.ToString() +"' y='"+ lower_left_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='3' x='"+ lower_right_x.ToString() +"' y='"+ lower_right_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='4' x='"+ upper_right_x.ToString() +"' y='"+ upper_right_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=			"</Vertices>";

			return strResultXML;
		}


        /// <summary>
        /// Modify the Microstation view to displace the master file information.
        /// </summary>
        /// <param name="x">x-coordinate for the centroid point of the elements to show.</param>
        /// <param name="y">y-coordinate for the centroid point of the elements to show.</param>
        /// <param name="z">z-coordinate for the centroid point of the elements to show.</param>
        private void FitScreenToStructure(double x, double y, double z)
		{
			// Find the lower left corner.
			double low_x = x - 10;
			// The frame is not centred on the point: it runs from x-10 to x+50 and from y-60 to
			// y+10. Example: (1000,2000) gives corners (990,2010), (990,1940), (1050,1940) and
			// (1050,2010).
			double high_y = y + 10;

			// Calculate all the corners.
			double upper_left_x = low_x;
			double upper_left_y = y - 60;
			double lower_left_x = low_x;
			double lower_left_y = upper_left_y;
			double lower_right_x = x + 50;
			double lower_right_y = upper_left_y;
			double upper_right_x = lower_right_x;
			double upper_right_y = high_y;
			// Corner order matches BuildPipeRangeXML: upper left, lower left, lower right, upper
			// right, at the given z.
			string strZValue = z.ToString();

			string strResultXML =     "<Vertices>";
			strResultXML +=				"<Point order='1' x='"+ low_x.ToString() +"' y='"+ high_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='2' x='"+ upper_left_x.ToString() +"' y='"+ upper_left_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='3' x='"+ lower_right_x.ToString() +"' y='"+ lower_right_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='4' x='"+ upper_right_x.ToString() +"' y='"+ upper_right_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=			"</Vertices>";

			// Uses the same FitViewXSRange command as the pipe zoom in ChangeDrainageRun.
			App.SendMessage("FitViewXSRange:" + strResultXML);
			
			return;
		}



		/// <summary>
		/// Modify the Microstation view to displace the master file information.
		/// </summary>
		/// <param name="x">x-coordinate for the centroid point of the elements to show.</param>
		/// <param name="y">y-coordinate for the centroid point of the elements to show.</param>
		/// <param name="z">z-coordinate for the centroid point of the elements to show.</param>
		private void FitScreenToSummary(double x, double y, double z)
		{
			// Find the lower left corner.
			double low_x = x - 10;
			// Same offsets and corner order as FitScreenToStructure; the two frames are identical.
			double high_y = y + 10;

			// Calculate all the corners.
			double upper_left_x = low_x;
			double upper_left_y = y - 60;
			double lower_left_x = low_x;
			double lower_left_y = upper_left_y;
			double lower_right_x = x + 50;
			double lower_right_y = upper_left_y;
			double upper_right_x = lower_right_x;
			double upper_right_y = high_y;
			string strZValue = z.ToString();

			string strResultXML =     "<Vertices>";
			strResultXML +=				"<Point order='1' x='"+ low_x.ToString() +"' y='"+ high_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='2' x='"+ upper_left_x.ToString() +"' y='"+ upper_left_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='3' x='"+ lower_right_x.ToString() +"' y='"+ lower_right_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=				"<Point order='4' x='"+ upper_right_x.ToString() +"' y='"+ upper_right_y.ToString() +"' z='"+ strZValue +"' />"; 
			strResultXML +=			"</Vertices>";

			// Sent through the same FitViewXSRange command.
			App.SendMessage("FitViewXSRange:" + strResultXML);
			
			return;
		}


		/// <summary>
		/// Open the DLBPlot program configured to read our drainage report file.
		/// </summary>
		private void OpenDLBPlotProgram(string scale_switch)
		{
			// Get the full path to the DLB Plot executable.
			string strConfig = App.SendMessage("GetConfigValue:_USTN_SITE");
			// The executable path is the _USTN_SITE configuration value with a fixed relative path
			// appended, so that value must end with a separator.
			string strProgramPath = strConfig + "win32\\DLBPlot\\dlbplot.exe";
			// strProgram joins path and switch only for the error message; RunProgram receives
			// them separately.
			string strProgram = strProgramPath + " " + scale_switch;

			try
			{
				// Ask for the program location if it is not in the expected place.
				if (!System.IO.File.Exists(strProgramPath))
				{
					// Ask for the new file.
					openFileDialog.Title = "Find DLBPlot Program";
					openFileDialog.FileName = "DLBPlot";
					openFileDialog.CheckFileExists = true;
					openFileDialog.Filter = "Executable files (*.exe)|*.exe|All files (*.*)|*.*";
					openFileDialog.DefaultExt = "exe";
					// Dismissing the file dialog ends quietly, without the error message.
					if(openFileDialog.ShowDialog() != DialogResult.OK)
					{
						return;
					}
					// The picked path is used for this launch only and is not stored.
					strProgramPath = openFileDialog.FileName;
					strProgram = strProgramPath + " " + scale_switch;
				}
				// Any exception from the existence check, the dialog or RunProgram is caught and
				// reported with the attempted command line.
				AssemblyHelper.RunProgram(strProgramPath, scale_switch, false);
			}
			catch
			{
				// Example message: Unable to launch DLBPlot program
				// C:\site\win32\DLBPlot\dlbplot.exe E.
				string strMessage = "Unable to launch DLBPlot program " + strProgram;
				MessageBox.Show(strMessage);
			}
			
			return;
		}


		/// <summary>
		/// Extract numeric info from the first numeric word of a complex text string.
		/// </summary>
		private string ExtractNumericText(string text_line)
		{
			// Get the first numeric word of the text string.
			string strResult = "0";
			// Splits on spaces and parentheses and returns the first piece that double.TryParse
			// accepts, reformatted by ToString, or "0" when none does. Example: "EL 102.50 (TOP)"
			// splits into "EL", "102.50", "", "TOP", "" and returns "102.5".
			string strDelimiters = " ()";
			char[] charArray = strDelimiters.ToCharArray();
			string[] StringHelpers = null;
			StringHelpers = text_line.Split(charArray);
			foreach (string word in StringHelpers)
			{
				double numValue;
				// NumberStyles.Any with a null provider uses the current culture and also accepts
				// signs, thousands separators and currency symbols, so "1,250" parses as 1250
				// where a comma groups thousands.
				if (double.TryParse(word, NumberStyles.Any, null, out numValue)) 
				{
					// Reformatting drops trailing zeros, so "102.50" becomes "102.5".
					strResult = numValue.ToString();
					break;
				}
			}

			// Empty input splits into one empty piece, which fails to parse, so the result is "0".
			return strResult;
		}


		/// <summary>
		/// Starts a pick-text command in the host. The XML names the callback
		/// DrainageCMD:StructureNo1Text and holds an empty Text element;
		/// Messenger_MessageReceivedEvent has a StructureNo1Text branch that reads /SelectText/Text
		/// into txtStructureNo1.
		/// </summary>
		private void btnCopyStruct1Text_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			// The empty Text element is the slot that the reply's /SelectText/Text lookup reads.
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:StructureNo1Text\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}


		/// <summary>
		/// Same pick-text request, naming Top1Text, whose branch extracts a number into txtTop1.
		/// </summary>
		private void btnCopyStruct1Top_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:Top1Text\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}


		/// <summary>
		/// Same request for FlowLine1Text, filling txtFlowLine1.
		/// </summary>
		private void btnCopyStruct1FL_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:FlowLine1Text\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}

		/// <summary>
		/// Same request for Bottom1Text; the Measure button beside it computes the value from a
		/// picked point instead.
		/// </summary>
		private void btnCopyStruct1Bottom_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:Bottom1Text\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}


		/// <summary>
		/// Starts a pick-line command. The MeasureStruct1Bottom branch reads the y of Point order 1
		/// under /SelectLine/PointData, the shape laid out here with empty coordinates.
		/// </summary>
		private void btnMeasureStruct1Bottom_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			string strLine =  "<SelectLine><Callback command_name=\"DrainageCMD:MeasureStruct1Bottom\"/>";
			// Only one point slot is provided, and only its y is used by the reply branch.
			strLine += "<PointData type=\"\" ><Point order=\"1\" x=\"\" y=\"\" z=\"\" /></PointData></SelectLine>";
			xmlDoc.LoadXml(strLine);

			// send command to start select line command.
			App.SendMessage("StartSelectLineCommand:" + xmlDoc.OuterXml);		
		}



		/// <summary>
		/// Pick-text request for StructureNo2Text, filling txtStructureNo2 as text.
		/// </summary>
		private void btnCopyStrunct2Text_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:StructureNo2Text\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}


		/// <summary>
		/// Same request for Top2Text.
		/// </summary>
		private void btnCopyStruct2Top_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:Top2Text\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}


		/// <summary>
		/// Same request for FlowLine2Text.
		/// </summary>
		private void btnCopyStruct2FL_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:FlowLine2Text\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}


		/// <summary>
		/// Same request for Bottom2Text.
		/// </summary>
		private void btnCopyStruct2Bottom_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:Bottom2Text\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}



		/// <summary>
		/// Pick-line request for structure 2; the reply converts the picked y through the structure
		/// 2 reference element.
		/// </summary>
		private void btnMeasureStruct2Bottom_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			string strLine =  "<SelectLine><Callback command_name=\"DrainageCMD:MeasureStruct2Bottom\"/>";
			strLine += "<PointData type=\"\" ><Point order=\"1\" x=\"\" y=\"\" z=\"\" /></PointData></SelectLine>";
			xmlDoc.LoadXml(strLine);

			// send command to start select line command.
			App.SendMessage("StartSelectLineCommand:" + xmlDoc.OuterXml);		
		}


		/// <summary>
		/// Pick-text request for LengthText, whose branch extracts a number into txtLength.
		/// </summary>
		private void btnCopyLengthText_Click(object sender, System.EventArgs e)
		{
			// Prepare command message.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<SelectText><Callback command_name=\"DrainageCMD:LengthText\"/><Text/></SelectText>");

			// send command to start select text command.
			App.SendMessage("StartSelectTextCommand:" + xmlDoc.OuterXml);
		}


		/// <summary>
		/// Runs each time the form loses activation.
		/// </summary>
		private void Drainage_Deactivate(object sender, System.EventArgs e)
		{
			// Toggle the topmost state to keep this window stacked above the other application.
			this.TopMost = true;
			// Setting TopMost true and then false raises the window once in the z-order without
			// leaving it permanently topmost.
			this.TopMost = false;
		}


        #endregion

	}
}
