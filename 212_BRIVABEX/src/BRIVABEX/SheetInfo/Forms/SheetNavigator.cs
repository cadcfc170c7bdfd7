/*
 * Runs a two-tab sheet index window: tab 0 holds the navigator grid view and tab 1 the
 * single-sheet editor, and both are built on the first activation rather than on load. Menu clicks
 * go to private helpers that load an XML index into the shared App.NavigatorDataSet, open child
 * dialogs through App, or switch RenumberingMode and RevisionMode. DoLayout is the one place that
 * turns those two flags into menu enablement, back colour, status-bar text and grid height, so
 * every mode change is followed by a DoLayout call. Window raising, focus, screen changes and
 * shutdown are requested from the host through App.SendMessage string commands. Each tab remembers
 * its own window size.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo.Views;
using BRIVABEX.SheetInfo.ChildForms;

namespace BRIVABEX.SheetInfo.Forms
{
	internal class SheetNavigator : System.Windows.Forms.Form
	{
		/// <summary>
		/// Set by LoadNavigatorIndex before parsing and reset to empty if loading fails;
		/// CancelRenumbering and CancelRevisionChanges reload the index from this path, and
		/// StartRenumbering reads its creation time.
		/// </summary>
		internal string CurrentNavigatorIndexFullPath = "";  // full path to the full index file path
		/// <summary>
		/// Read from the version attribute of /KeySheetFiles; LoadNavigatorIndex only acts on "",
		/// "2.0" and "3.0".
		/// </summary>
		internal string CurrentNavigatorIndexVersion = "";  //  version of the index file (type "2" if Version2)
		/// <summary>
		/// Read from the type attribute; only "component" is tested, and any other value, empty
		/// included, is treated as a project index for the caption and loaded flag.
		/// </summary>
		internal string CurrentNavigatorIndexType = "";  // "project" or "component"
		/// <summary>
		/// Set by LoadNavigatorIndex from App.SheetInfo.GetProjectRoot, or from the index file's
		/// parent folder when that call returns the path unchanged.
		/// </summary>
		internal string NavigatorRootProjectFolder = "";  // root level project folder in navigator index path
		/// <summary>
		/// Appended to "Rev" in the status panel while RevisionMode is on, so the default gives
		/// "Rev00".
		/// </summary>
		internal string RevisionNumber = "00";  // renumbering and revisioning flag
		internal bool UpdateSheetNumberReferences = true;
		//
		internal Application App;
		//
		internal NavigatorView NavigatorView;
		/// <summary>
		/// SingleView and NavigatorView stay null until the first FormActivated; DoLayout,
		/// ActivateNavigatorTab and most menu handlers dereference them.
		/// </summary>
		internal SingleSheetView SingleView;
		/// <summary>
		/// Replaced with a new dialog each time ShowViewBorderDefDialog runs.
		/// </summary>
		internal ViewBorderDefDialog SheetBorderDefinitionsDialog;
		//
		internal XmlDocument CurrentNavigatorIndex;
		//
		// following members are used to resize the form on the two tabs
		private int NavigatorWidth = 737;
		/// <summary>
		/// Per-tab window sizes: SheetNavigator_SizeChanged stores the current size into the pair
		/// for the selected tab, and tabControl1_SelectedIndexChanged applies the pair of the newly
		/// selected tab.
		/// </summary>
		private int NavigatorHeight = 381;
		private int SingleWidth = 737;
		private int SingleHeight = 381;
		/// <summary>
		/// Cleared while a tab switch resizes the form; without this, setting Height fires
		/// SizeChanged and would save the old width into the new tab's pair before its own width is
		/// applied.
		/// </summary>
		private bool handleSizeEvent = true;
		//
		internal bool RenumberingMode;
		/// <summary>
		/// Read by DoLayout and statusBar1_DrawItem; StartRenumbering sets it, and the cancel and
		/// exit methods clear it.
		/// </summary>
		internal bool RevisionMode;
		internal bool AllowAdvancedModifications;
		/// <summary>
		/// When false, FormClosing asks for confirmation if either mode is active.
		/// </summary>
		internal bool AllowClose;
		/// <summary>
		/// When true, FormClosing cancels the close at once without prompting or notifying the
		/// host.
		/// </summary>
		internal bool CancelFormClosing;
		internal bool UpdateCurrentDesignFileOnly;
		//
		private bool FormInitialized;
		//
		private Pen p = new Pen(Color.Red);
		/// <summary>
		/// The pen and brushes belong to the form, are used only by statusBar1_DrawItem and are
		/// released in Dispose.
		/// </summary>
		private SolidBrush brRedFontBrush = new SolidBrush(Color.Red);
		private SolidBrush brWhiteFontBrush = new SolidBrush(Color.White);
		private SolidBrush brControlFontBrush = new SolidBrush(Control.DefaultBackColor);
		//
		private MainMenu mainMenu1;
		private MenuItem mnuFile;
		private MenuItem mnuFileExit;
		private MenuItem mnuRenumberingStart;
		private MenuItem mnuRenumberingFinish;
		private MenuItem menuItem12;
		private MenuItem mnuRenumberingCancel;
		private MenuItem mnuHelp;
		private MenuItem mnuHelpContents;
		private MenuItem menuItem16;
		private MenuItem mnuHelpAbout;
		private OpenFileDialog openFileDialog1;
		private SaveFileDialog saveFileDialog1;
		internal StatusBarPanel statusBarMsgPanel;
		private StatusBarPanel statusBarRenum;
		private StatusBar statusBar1;
		internal TabControl tabControl1;
		private TabPage tabPage1;
		private TabPage tabPage2;
		private MenuItem mnuSettingsSheetBorderDefinitions;
		private MenuItem mnuRevisions;
		private MenuItem mnuRevisionsStart;
		private MenuItem mnuRevisionsApply;
		private MenuItem menuItem6;
		private MenuItem mnuRevisionsCancel;
		private MenuItem mnuEdit;
		private MenuItem mnuEditSelectAll;
		private MenuItem mnuEditSelectNone;
		private MenuItem mnuSettingsAllowAdvanced;
		private MenuItem mnuSettings;
		private MenuItem mnuFileNew;
		private MenuItem mnuFileOpenProject;
		private MenuItem mnuFileOpenComponent;
		private MenuItem menuItem1;
		private MenuItem menuItem4;
		private MenuItem menuItem5;
		private MenuItem mnuChangeScreen;
		private MenuItem mnuChangeScreenSeparator;
		private MenuItem mnuCreateProjectSettings;
        private MenuItem mnuRenumberingMultiEdit;
        private MenuItem mnuEditSheets;
        private MenuItem mnuAutoNumbering;
        private MenuItem mnuSetSheetOrder;
        private MenuItem mnuApplyAutoNumbering;
        private MenuItem menuItem19;
        private MenuItem mnuRenumbering;
        private MenuItem mnuIncrementSheets;
        private MenuItem mnuDecrementSelectedSheets;
        private MenuItem mnuInsertGaps;
        private MenuItem mnuRemoveGaps;
        private MenuItem mnuSequenceSheets;
        private MenuItem menuItem26;
        private MenuItem menuItem2;
        private MenuItem menuItem3;
        private MenuItem menuItem8;
        private MenuItem mnuAutoNumberingMode;
        private MenuItem mnuEditSheetsPrefix;
        private MenuItem mnuSelectByPrefix;
        private MenuItem menuItem9;
        private MenuItem mnuCreateSiteSettings;
        private MenuItem menuItem10;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// App is stored before InitializeComponent; the views and dataset are built later in
		/// FormActivated, not here.
		/// </summary>
		internal SheetNavigator(Application app)
		{
			//
			// Required for Windows Form Designer support
			//
			App = app;
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			p.Dispose();
			brRedFontBrush.Dispose();
			brWhiteFontBrush.Dispose();
			brControlFontBrush.Dispose();
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SheetNavigator));
			this.mainMenu1 = new System.Windows.Forms.MainMenu(this.components);
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuFileNew = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.mnuFileOpenProject = new System.Windows.Forms.MenuItem();
			this.mnuFileOpenComponent = new System.Windows.Forms.MenuItem();
			this.mnuChangeScreenSeparator = new System.Windows.Forms.MenuItem();
			this.mnuChangeScreen = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.mnuFileExit = new System.Windows.Forms.MenuItem();
			this.mnuEdit = new System.Windows.Forms.MenuItem();
			this.mnuEditSelectAll = new System.Windows.Forms.MenuItem();
			this.mnuEditSelectNone = new System.Windows.Forms.MenuItem();
			this.menuItem9 = new System.Windows.Forms.MenuItem();
			this.mnuSelectByPrefix = new System.Windows.Forms.MenuItem();
			this.mnuRenumberingMultiEdit = new System.Windows.Forms.MenuItem();
			this.mnuRenumberingStart = new System.Windows.Forms.MenuItem();
			this.mnuRenumberingFinish = new System.Windows.Forms.MenuItem();
			this.menuItem12 = new System.Windows.Forms.MenuItem();
			this.mnuEditSheets = new System.Windows.Forms.MenuItem();
			this.mnuEditSheetsPrefix = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.mnuRenumbering = new System.Windows.Forms.MenuItem();
			this.mnuIncrementSheets = new System.Windows.Forms.MenuItem();
			this.mnuDecrementSelectedSheets = new System.Windows.Forms.MenuItem();
			this.menuItem26 = new System.Windows.Forms.MenuItem();
			this.mnuInsertGaps = new System.Windows.Forms.MenuItem();
			this.mnuRemoveGaps = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.mnuSequenceSheets = new System.Windows.Forms.MenuItem();
			this.mnuAutoNumbering = new System.Windows.Forms.MenuItem();
			this.mnuAutoNumberingMode = new System.Windows.Forms.MenuItem();
			this.menuItem8 = new System.Windows.Forms.MenuItem();
			this.mnuSetSheetOrder = new System.Windows.Forms.MenuItem();
			this.mnuApplyAutoNumbering = new System.Windows.Forms.MenuItem();
			this.menuItem19 = new System.Windows.Forms.MenuItem();
			this.mnuRenumberingCancel = new System.Windows.Forms.MenuItem();
			this.mnuRevisions = new System.Windows.Forms.MenuItem();
			this.mnuRevisionsStart = new System.Windows.Forms.MenuItem();
			this.mnuRevisionsApply = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.mnuRevisionsCancel = new System.Windows.Forms.MenuItem();
			this.mnuSettings = new System.Windows.Forms.MenuItem();
			this.mnuSettingsSheetBorderDefinitions = new System.Windows.Forms.MenuItem();
			this.menuItem10 = new System.Windows.Forms.MenuItem();
			this.mnuCreateSiteSettings = new System.Windows.Forms.MenuItem();
			this.mnuCreateProjectSettings = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.mnuSettingsAllowAdvanced = new System.Windows.Forms.MenuItem();
			this.mnuHelp = new System.Windows.Forms.MenuItem();
			this.mnuHelpContents = new System.Windows.Forms.MenuItem();
			this.menuItem16 = new System.Windows.Forms.MenuItem();
			this.mnuHelpAbout = new System.Windows.Forms.MenuItem();
			this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
			this.statusBar1 = new System.Windows.Forms.StatusBar();
			this.statusBarMsgPanel = new System.Windows.Forms.StatusBarPanel();
			this.statusBarRenum = new System.Windows.Forms.StatusBarPanel();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			((System.ComponentModel.ISupportInitialize)(this.statusBarMsgPanel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarRenum)).BeginInit();
			this.tabControl1.SuspendLayout();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuFile,
																					  this.mnuEdit,
																					  this.mnuRenumberingMultiEdit,
																					  this.mnuRevisions,
																					  this.mnuSettings,
																					  this.mnuHelp});
			// 
			// mnuFile
			// 
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuFileNew,
																					this.menuItem1,
																					this.mnuFileOpenProject,
																					this.mnuFileOpenComponent,
																					this.mnuChangeScreenSeparator,
																					this.mnuChangeScreen,
																					this.menuItem5,
																					this.mnuFileExit});
			this.mnuFile.Text = "&File";
			this.mnuFile.Select += new System.EventHandler(this.mnuFile_Select);
			// 
			// mnuFileNew
			// 
			this.mnuFileNew.Index = 0;
			this.mnuFileNew.Text = "&New...";
			this.mnuFileNew.Select += new System.EventHandler(this.mnuFileNew_Select);
			this.mnuFileNew.Click += new System.EventHandler(this.mnuFileNew_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 1;
			this.menuItem1.Text = "-";
			// 
			// mnuFileOpenProject
			// 
			this.mnuFileOpenProject.Index = 2;
			this.mnuFileOpenProject.Text = "Open &Project Index";
			this.mnuFileOpenProject.Select += new System.EventHandler(this.mnuFileOpenProject_Select);
			this.mnuFileOpenProject.Click += new System.EventHandler(this.mnuFileOpenProject_Click);
			// 
			// mnuFileOpenComponent
			// 
			this.mnuFileOpenComponent.Index = 3;
			this.mnuFileOpenComponent.Text = "Open &Component Index";
			this.mnuFileOpenComponent.Select += new System.EventHandler(this.mnuFileOpenComponent_Select);
			this.mnuFileOpenComponent.Click += new System.EventHandler(this.mnuFileOpenComponent_Click);
			// 
			// mnuChangeScreenSeparator
			// 
			this.mnuChangeScreenSeparator.Index = 4;
			this.mnuChangeScreenSeparator.Text = "-";
			// 
			// mnuChangeScreen
			// 
			this.mnuChangeScreen.Index = 5;
			this.mnuChangeScreen.Text = "Change &Screen";
			this.mnuChangeScreen.Select += new System.EventHandler(this.mnuChangeScreen_Select);
			this.mnuChangeScreen.Click += new System.EventHandler(this.mnuChangeScreen_Click);
			// 
			// menuItem5
			// 
			this.menuItem5.Index = 6;
			this.menuItem5.Text = "-";
			// 
			// mnuFileExit
			// 
			this.mnuFileExit.Index = 7;
			this.mnuFileExit.Text = "E&xit";
			this.mnuFileExit.Select += new System.EventHandler(this.mnuFileExit_Select);
			this.mnuFileExit.Click += new System.EventHandler(this.mnuFileExit_Click);
			// 
			// mnuEdit
			// 
			this.mnuEdit.Index = 1;
			this.mnuEdit.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuEditSelectAll,
																					this.mnuEditSelectNone,
																					this.menuItem9,
																					this.mnuSelectByPrefix});
			this.mnuEdit.Text = "&Edit";
			this.mnuEdit.Select += new System.EventHandler(this.mnuEdit_Select);
			// 
			// mnuEditSelectAll
			// 
			this.mnuEditSelectAll.Index = 0;
			this.mnuEditSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA;
			this.mnuEditSelectAll.Text = "Select &All";
			this.mnuEditSelectAll.Select += new System.EventHandler(this.mnuEditSelectAll_Select);
			this.mnuEditSelectAll.Click += new System.EventHandler(this.mnuEditSelectAll_Click);
			// 
			// mnuEditSelectNone
			// 
			this.mnuEditSelectNone.Index = 1;
			this.mnuEditSelectNone.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			this.mnuEditSelectNone.Text = "Select &None";
			this.mnuEditSelectNone.Select += new System.EventHandler(this.mnuEditSelectNone_Select);
			this.mnuEditSelectNone.Click += new System.EventHandler(this.mnuEditSelectNone_Click);
			// 
			// menuItem9
			// 
			this.menuItem9.Index = 2;
			this.menuItem9.Text = "-";
			// 
			// mnuSelectByPrefix
			// 
			this.mnuSelectByPrefix.Index = 3;
			this.mnuSelectByPrefix.Text = "Select by &Prefix";
			this.mnuSelectByPrefix.Click += new System.EventHandler(this.mnuSelectByPrefix_Click);
			// 
			// mnuRenumberingMultiEdit
			// 
			this.mnuRenumberingMultiEdit.Index = 2;
			this.mnuRenumberingMultiEdit.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																									this.mnuRenumberingStart,
																									this.mnuRenumberingFinish,
																									this.menuItem12,
																									this.mnuEditSheets,
																									this.mnuEditSheetsPrefix,
																									this.menuItem2,
																									this.mnuRenumbering,
																									this.mnuAutoNumbering,
																									this.menuItem19,
																									this.mnuRenumberingCancel});
			this.mnuRenumberingMultiEdit.Text = "&Renumbering / Multi-Edit";
			this.mnuRenumberingMultiEdit.Select += new System.EventHandler(this.mnuRenumbering_Select);
			// 
			// mnuRenumberingStart
			// 
			this.mnuRenumberingStart.Index = 0;
			this.mnuRenumberingStart.Text = "&Start Process";
			this.mnuRenumberingStart.Select += new System.EventHandler(this.mnuRenumberingStart_Select);
			this.mnuRenumberingStart.Click += new System.EventHandler(this.mnuRenumberingStart_Click);
			// 
			// mnuRenumberingFinish
			// 
			this.mnuRenumberingFinish.Enabled = false;
			this.mnuRenumberingFinish.Index = 1;
			this.mnuRenumberingFinish.Text = "&Finish && Apply Changes";
			this.mnuRenumberingFinish.Select += new System.EventHandler(this.mnuRenumberingFinish_Select);
			this.mnuRenumberingFinish.Click += new System.EventHandler(this.mnuRenumberingFinish_Click);
			// 
			// menuItem12
			// 
			this.menuItem12.Index = 2;
			this.menuItem12.Text = "-";
			// 
			// mnuEditSheets
			// 
			this.mnuEditSheets.Enabled = false;
			this.mnuEditSheets.Index = 3;
			this.mnuEditSheets.Text = "&Edit Sheet(s)";
			this.mnuEditSheets.Click += new System.EventHandler(this.mnuEditSheets_Click);
			// 
			// mnuEditSheetsPrefix
			// 
			this.mnuEditSheetsPrefix.Enabled = false;
			this.mnuEditSheetsPrefix.Index = 4;
			this.mnuEditSheetsPrefix.Text = "Change Sheet &Prefixes";
			this.mnuEditSheetsPrefix.Click += new System.EventHandler(this.mnuEditSheetsPrefix_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.Index = 5;
			this.menuItem2.Text = "-";
			// 
			// mnuRenumbering
			// 
			this.mnuRenumbering.Enabled = false;
			this.mnuRenumbering.Index = 6;
			this.mnuRenumbering.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							this.mnuIncrementSheets,
																							this.mnuDecrementSelectedSheets,
																							this.menuItem26,
																							this.mnuInsertGaps,
																							this.mnuRemoveGaps,
																							this.menuItem3,
																							this.mnuSequenceSheets});
			this.mnuRenumbering.Text = "&Renumbering";
			// 
			// mnuIncrementSheets
			// 
			this.mnuIncrementSheets.Index = 0;
			this.mnuIncrementSheets.Text = "I&ncrement Selected Sheets";
			this.mnuIncrementSheets.Click += new System.EventHandler(this.mnuIncrementSheets_Click);
			// 
			// mnuDecrementSelectedSheets
			// 
			this.mnuDecrementSelectedSheets.Index = 1;
			this.mnuDecrementSelectedSheets.Text = "&Decrement Selected Sheets";
			this.mnuDecrementSelectedSheets.Click += new System.EventHandler(this.mnuDecrementSelectedSheets_Click);
			// 
			// menuItem26
			// 
			this.menuItem26.Index = 2;
			this.menuItem26.Text = "-";
			// 
			// mnuInsertGaps
			// 
			this.mnuInsertGaps.Index = 3;
			this.mnuInsertGaps.Text = "&Insert Sheet Placeholders";
			this.mnuInsertGaps.Click += new System.EventHandler(this.mnuInsertGaps_Click);
			// 
			// mnuRemoveGaps
			// 
			this.mnuRemoveGaps.Index = 4;
			this.mnuRemoveGaps.Text = "&Remove Sheet Placeholders";
			this.mnuRemoveGaps.Click += new System.EventHandler(this.mnuRemoveGaps_Click);
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 5;
			this.menuItem3.Text = "-";
			// 
			// mnuSequenceSheets
			// 
			this.mnuSequenceSheets.Index = 6;
			this.mnuSequenceSheets.Text = "&Sequence Selected Sheets";
			this.mnuSequenceSheets.Click += new System.EventHandler(this.mnuSequenceSheets_Click);
			// 
			// mnuAutoNumbering
			// 
			this.mnuAutoNumbering.Enabled = false;
			this.mnuAutoNumbering.Index = 7;
			this.mnuAutoNumbering.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							 this.mnuAutoNumberingMode,
																							 this.menuItem8,
																							 this.mnuSetSheetOrder,
																							 this.mnuApplyAutoNumbering});
			this.mnuAutoNumbering.Text = "&Auto Numbering";
			this.mnuAutoNumbering.Popup += new System.EventHandler(this.mnuAutoNumbering_Popup);
			// 
			// mnuAutoNumberingMode
			// 
			this.mnuAutoNumberingMode.Index = 0;
			this.mnuAutoNumberingMode.Text = "&Auto Numbering Mode";
			this.mnuAutoNumberingMode.Click += new System.EventHandler(this.mnuAutoNumberingMode_Click);
			// 
			// menuItem8
			// 
			this.menuItem8.Index = 1;
			this.menuItem8.Text = "-";
			// 
			// mnuSetSheetOrder
			// 
			this.mnuSetSheetOrder.Enabled = false;
			this.mnuSetSheetOrder.Index = 2;
			this.mnuSetSheetOrder.Text = "&Set Sheet Order";
			this.mnuSetSheetOrder.Click += new System.EventHandler(this.mnuSetSheetOrder_Click);
			// 
			// mnuApplyAutoNumbering
			// 
			this.mnuApplyAutoNumbering.Enabled = false;
			this.mnuApplyAutoNumbering.Index = 3;
			this.mnuApplyAutoNumbering.Text = "&Apply Auto Numbering";
			this.mnuApplyAutoNumbering.Click += new System.EventHandler(this.mnuApplyAutoNumbering_Click);
			// 
			// menuItem19
			// 
			this.menuItem19.Index = 8;
			this.menuItem19.Text = "-";
			// 
			// mnuRenumberingCancel
			// 
			this.mnuRenumberingCancel.Enabled = false;
			this.mnuRenumberingCancel.Index = 9;
			this.mnuRenumberingCancel.Text = "&Cancel && Exit Process";
			this.mnuRenumberingCancel.Select += new System.EventHandler(this.mnuRenumberingCancel_Select);
			this.mnuRenumberingCancel.Click += new System.EventHandler(this.mnuRenumberingCancel_Click);
			// 
			// mnuRevisions
			// 
			this.mnuRevisions.Index = 3;
			this.mnuRevisions.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.mnuRevisionsStart,
																						 this.mnuRevisionsApply,
																						 this.menuItem6,
																						 this.mnuRevisionsCancel});
			this.mnuRevisions.Text = "Re&visions";
			this.mnuRevisions.Select += new System.EventHandler(this.mnuRevisions_Select);
			// 
			// mnuRevisionsStart
			// 
			this.mnuRevisionsStart.Index = 0;
			this.mnuRevisionsStart.Text = "&Start Process";
			this.mnuRevisionsStart.Select += new System.EventHandler(this.mnuRevisionsStart_Select);
			this.mnuRevisionsStart.Click += new System.EventHandler(this.mnuRevisionsStart_Click);
			// 
			// mnuRevisionsApply
			// 
			this.mnuRevisionsApply.Enabled = false;
			this.mnuRevisionsApply.Index = 1;
			this.mnuRevisionsApply.Text = "&Finish && Apply Changes";
			this.mnuRevisionsApply.Select += new System.EventHandler(this.mnuRevisionsApply_Select);
			this.mnuRevisionsApply.Click += new System.EventHandler(this.mnuRevisionsApply_Click);
			// 
			// menuItem6
			// 
			this.menuItem6.Index = 2;
			this.menuItem6.Text = "-";
			// 
			// mnuRevisionsCancel
			// 
			this.mnuRevisionsCancel.Enabled = false;
			this.mnuRevisionsCancel.Index = 3;
			this.mnuRevisionsCancel.Text = "&Cancel && Exit Process";
			this.mnuRevisionsCancel.Select += new System.EventHandler(this.mnuRevisionsCancel_Select);
			this.mnuRevisionsCancel.Click += new System.EventHandler(this.mnuRevisionsCancel_Click);
			// 
			// mnuSettings
			// 
			this.mnuSettings.Index = 4;
			this.mnuSettings.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						this.mnuSettingsSheetBorderDefinitions,
																						this.menuItem10,
																						this.mnuCreateSiteSettings,
																						this.mnuCreateProjectSettings,
																						this.menuItem4,
																						this.mnuSettingsAllowAdvanced});
			this.mnuSettings.Text = "&Settings";
			this.mnuSettings.Select += new System.EventHandler(this.menuItem1_Select);
			this.mnuSettings.Popup += new System.EventHandler(this.mnuSettings_Popup);
			// 
			// mnuSettingsSheetBorderDefinitions
			// 
			this.mnuSettingsSheetBorderDefinitions.Index = 0;
			this.mnuSettingsSheetBorderDefinitions.Text = "&Sheet Border Definitions";
			this.mnuSettingsSheetBorderDefinitions.Select += new System.EventHandler(this.mnuSettingsSheetBorderDefinitions_Select);
			this.mnuSettingsSheetBorderDefinitions.Click += new System.EventHandler(this.mnuSettingsSheetBorderDefinitions_Click);
			// 
			// menuItem10
			// 
			this.menuItem10.Index = 1;
			this.menuItem10.Text = "-";
			// 
			// mnuCreateSiteSettings
			// 
			this.mnuCreateSiteSettings.Index = 2;
			this.mnuCreateSiteSettings.Text = "Create &Site-Level Settings XML";
			this.mnuCreateSiteSettings.Click += new System.EventHandler(this.mnuCreateSiteSettings_Click);
			// 
			// mnuCreateProjectSettings
			// 
			this.mnuCreateProjectSettings.Index = 3;
			this.mnuCreateProjectSettings.Text = "Create &Project-Level Settings XML";
			this.mnuCreateProjectSettings.Select += new System.EventHandler(this.mnuCreateProjectSettings_Select);
			this.mnuCreateProjectSettings.Click += new System.EventHandler(this.mnuCreateProjectSettings_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Index = 4;
			this.menuItem4.Text = "-";
			// 
			// mnuSettingsAllowAdvanced
			// 
			this.mnuSettingsAllowAdvanced.Index = 5;
			this.mnuSettingsAllowAdvanced.Text = "&Allow Advanced Modifications";
			this.mnuSettingsAllowAdvanced.Select += new System.EventHandler(this.mnuSettingsAllowAdvanced_Select);
			this.mnuSettingsAllowAdvanced.Click += new System.EventHandler(this.mnuSettingsAllowAdvanced_Click);
			// 
			// mnuHelp
			// 
			this.mnuHelp.Index = 5;
			this.mnuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuHelpContents,
																					this.menuItem16,
																					this.mnuHelpAbout});
			this.mnuHelp.Text = "&Help";
			this.mnuHelp.Select += new System.EventHandler(this.mnuHelp_Select);
			// 
			// mnuHelpContents
			// 
			this.mnuHelpContents.Index = 0;
			this.mnuHelpContents.Text = "&Contents";
			this.mnuHelpContents.Select += new System.EventHandler(this.mnuHelpContents_Select);
			this.mnuHelpContents.Click += new System.EventHandler(this.mnuHelpContents_Click);
			// 
			// menuItem16
			// 
			this.menuItem16.Index = 1;
			this.menuItem16.Text = "-";
			// 
			// mnuHelpAbout
			// 
			this.mnuHelpAbout.Index = 2;
			this.mnuHelpAbout.Text = "&About...";
			this.mnuHelpAbout.Select += new System.EventHandler(this.mnuHelpAbout_Select);
			this.mnuHelpAbout.Click += new System.EventHandler(this.mnuHelpAbout_Click);
			// 
			// openFileDialog1
			// 
			this.openFileDialog1.DefaultExt = "xml";
			this.openFileDialog1.FileName = "SheetInfo.xml";
			this.openFileDialog1.Filter = "Index Files (*.xml)|*.xml|All files (*.*)|*.*";
			this.openFileDialog1.Title = "Select Index File (XML)";
			// 
			// saveFileDialog1
			// 
			this.saveFileDialog1.DefaultExt = "xml";
			this.saveFileDialog1.FileName = "SheetInfo.xml";
			this.saveFileDialog1.Filter = "Index Files (*.xml)|*.xml|All files (*.*)|*.*";
			this.saveFileDialog1.Title = "Create Index File (XML)";
			// 
			// statusBar1
			// 
			this.statusBar1.Location = new System.Drawing.Point(0, 285);
			this.statusBar1.Name = "statusBar1";
			this.statusBar1.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																						  this.statusBarMsgPanel,
																						  this.statusBarRenum});
			this.statusBar1.ShowPanels = true;
			this.statusBar1.Size = new System.Drawing.Size(721, 21);
			this.statusBar1.TabIndex = 1;
			this.statusBar1.DrawItem += new System.Windows.Forms.StatusBarDrawItemEventHandler(this.statusBar1_DrawItem);
			// 
			// statusBarMsgPanel
			// 
			this.statusBarMsgPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.statusBarMsgPanel.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None;
			this.statusBarMsgPanel.Name = "statusBarMsgPanel";
			this.statusBarMsgPanel.Width = 640;
			// 
			// statusBarRenum
			// 
			this.statusBarRenum.Alignment = System.Windows.Forms.HorizontalAlignment.Center;
			this.statusBarRenum.MinWidth = 64;
			this.statusBarRenum.Name = "statusBarRenum";
			this.statusBarRenum.Style = System.Windows.Forms.StatusBarPanelStyle.OwnerDraw;
			this.statusBarRenum.Width = 64;
			// 
			// tabControl1
			// 
			this.tabControl1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Controls.Add(this.tabPage2);
			this.tabControl1.Location = new System.Drawing.Point(4, 4);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(714, 278);
			this.tabControl1.TabIndex = 2;
			// 
			// tabPage1
			// 
			this.tabPage1.Location = new System.Drawing.Point(4, 22);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(706, 252);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Navigator";
			// 
			// tabPage2
			// 
			this.tabPage2.Location = new System.Drawing.Point(4, 22);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(706, 252);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "Sheet Edit";
			// 
			// SheetNavigator
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.Control;
			this.ClientSize = new System.Drawing.Size(721, 306);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.statusBar1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Location = new System.Drawing.Point(200, 150);
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.MinimizeBox = false;
			this.Name = "SheetNavigator";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Sheet Navigator";
			this.Load += new System.EventHandler(this.SheetNavigator_Load);
			this.Closed += new System.EventHandler(this.SheetNavigator_Closed);
			this.Activated += new System.EventHandler(this.SheetNavigator_Activated);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SheetNavigator_FormClosing);
			((System.ComponentModel.ISupportInitialize)(this.statusBarMsgPanel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarRenum)).EndInit();
			this.tabControl1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion


		/// <summary>
		/// Runs on every Activated event and always sends a raise command to the host first; after
		/// the first run it only forwards to App.MainFormActivated, while the first run builds the
		/// views and dataset.
		/// </summary>
		private void FormActivated()
		{
			try 
			{
				App.SendMessage("SetMicroStationTop");
				//
				if (FormInitialized)
				{
					App.MainFormActivated();
					return;
				}
				//
				FormInitialized = true;
				// The Sheet Edit tab is selected and sized before the SizeChanged and
				// SelectedIndexChanged handlers are attached, so this first switch and resize is
				// neither recorded nor turned into a tab-size swap.
				tabControl1.SelectedIndex = 1;
				this.Height = SingleHeight;
				this.Width = SingleWidth;
				this.SizeChanged += new System.EventHandler(this.SheetNavigator_SizeChanged);
				this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
				//
				//
				string result = App.SendMessage("IsTwoApplicationWindows");
				// The Change Screen item and its separator are hidden unless the host replies
				// exactly "True".
				if (result != "True")
				{
					mnuChangeScreen.Visible = false;
					mnuChangeScreenSeparator.Visible = false;
				}
				//
				// initialize child views (SingleSheetView, NavigatorView) 
				App.NavigatorDataSet = new System.Data.DataSet("Navigator");
				App.Navigator.BuildDataSet.BuildDgnTable();
				App.Navigator.BuildDataSet.BuildModelTable();
				App.Navigator.BuildDataSet.BuildSheetTable();
				App.Navigator.BuildDataSet.BuildDgnModelRelation();
				App.Navigator.BuildDataSet.BuildModelSheetRelation();
				App.Navigator.BuildDataSet.BuildDgnSheetRelation();
				App.Navigator.BuildDataSet.BuildSheetTableExpressions();
				NavigatorView = (NavigatorView) new NavigatorView(App);
				NavigatorView.Visible = true;
				NavigatorView.Dock = DockStyle.Fill;
				this.tabControl1.TabPages[0].Controls.Add(NavigatorView);
				SingleView = (SingleSheetView) new SingleSheetView(App);
				SingleView.Visible = true;
				SingleView.Dock = DockStyle.Fill;
				this.tabControl1.TabPages[1].Controls.Add(SingleView);
				// DoLayout touches both NavigatorView and SingleView, so it can only run after
				// both have been created and added to their tabs.
				DoLayout();
				SingleView.LoadSheets(false);  // creates a menu of SheetNames
				//
			}
			catch (System.Exception ex)
			{
				// FormInitialized is already true at this point, so a failure during the build is
				// reported but not retried on later activations.
				App.ShowExceptionBox(ex);
			}
		}


		private void FormLoad()
		{
			// no initialization actions here
			// must handle these actions in the Form_Activated event
		}

		/// <summary>
		/// Switches between host windows "1" and "0": a reply of "1" moves to window 0, and any
		/// other reply, empty included, moves to window 1. The form's handle is then sent so the
		/// host can make the new window its owner, and the form is placed at (10, 10).
		/// </summary>
		private void ChangeScreen()
		{
			string result = App.SendMessage("GetApplicationWindow");
			if (result == "1")
			{
				App.SendMessage("SetApplicationWindow:0");
			}
			else
			{
				App.SendMessage("SetApplicationWindow:1");
			}
			// make the current MicroStation window the Owner Window
			App.SendMessage("SetMicroStationChild:" + this.Handle.ToString());
			//
			this.Location = new Point(10, 10);
		}


		/// <summary>
		/// Forwards to App.Settings without first switching tabs or saving pending sheet edits,
		/// unlike the File menu actions.
		/// </summary>
		private void CreateProjectSettings()
		{
			App.Settings.CreateProjectSettingsDocument();
		}


		private void CreateSiteSettings()
		{
			App.Settings.CreateSiteSettingsDocument();
		}


		/// <summary>
		/// SingleView.SaveChanges may prompt; a result equal to SingleView.CANCEL leaves the tab
		/// unchanged and returns false, and callers then abort. Otherwise the editor is refreshed
		/// and tab 0 is selected, which also applies the navigator's remembered size.
		/// </summary>
		internal bool ActivateNavigatorTab()
		{
			// saves any in-process changes prior to activating
			int result = SingleView.SaveChanges();
			if (result == SingleView.CANCEL) return false;
			SingleView.RefreshInterface();
			tabControl1.SelectedIndex = 0;
			return true;
		}

		/// <summary>
		/// Switches without calling SaveChanges and always returns true.
		/// </summary>
		internal bool ActivateSheetEditTab()
		{
			tabControl1.SelectedIndex = 1;
			return true;
		}


		/// <summary>
		/// The child form type has the same name as this method; the dialog opens only after
		/// ActivateNavigatorTab succeeds.
		/// </summary>
		private void CreateNewIndex()
		{
			if (!ActivateNavigatorTab()) return;
			CreateNewIndex childForm = new CreateNewIndex(App);
			App.ShowChildForm(childForm);
		}


		/// <summary>
		/// Opens the same dialog as CreateNewIndex, then calls SelectComponentIndex on it after
		/// App.ShowChildForm returns.
		/// </summary>
		private void CreateNewComponentIndex()
		{
			if (!ActivateNavigatorTab()) return;
			CreateNewIndex childForm = new CreateNewIndex(App);
			App.ShowChildForm(childForm);
			childForm.SelectComponentIndex();
		}


		/// <summary>
		/// SetProjectPaths runs first so that App.ProjectIndexPath is current before OpenIndex
		/// reads it.
		/// </summary>
		internal void OpenProjectIndex()
		{
			if (!ActivateNavigatorTab()) return;
			App.SheetInfo.SetProjectPaths();
			OpenIndex("Project", App.ProjectIndexPath);
		}


		internal void OpenComponentIndex()
		{
			if (!ActivateNavigatorTab()) return;
			App.SheetInfo.SetProjectPaths();

			// if project index file is newer than component index, ask if user wants to rebuild first
			try			
			{
				// The check runs only when both files exist and compares UTC last-write times.
				// "Cancel" opens nothing, "Yes" creates a new component index instead of opening
				// one, and "No" falls through to open the existing file.
				if ((File.Exists(App.ProjectIndexPath)) && (File.Exists(App.ComponentIndexPath)))
				{
					DateTime projectIndexDateUTC = File.GetLastWriteTimeUtc(App.ProjectIndexPath);
					DateTime componentIndexDateUTC = File.GetLastWriteTimeUtc(App.ComponentIndexPath);
					if (projectIndexDateUTC.CompareTo(componentIndexDateUTC) > 0)
					{
						string msg = "The existing project index file is newer than the component index file.\n\n";
						msg += "Would you like to create a new component index file?";
						string result = App.ShowQuestionBox(msg, "Update Component Index File?", MessageBoxButtons.YesNoCancel);
						if (result == "Cancel") return;
						if (result == "Yes") 
						{
							this.CreateNewComponentIndex();
							return;
						}
					}
				}
			}
			catch
			{
				// no code here
			}

			// open the existing component index
			OpenIndex("Component", App.ComponentIndexPath);
		}


		/// <summary>
		/// An empty index_file means the folder lookup failed and produces "&lt;index_name&gt;
		/// folder not found"; a non-empty path that doesn't exist produces the missing-file
		/// warning; otherwise the file is loaded and no message is shown.
		/// </summary>
		private void OpenIndex(string index_name, string index_file)
		{
			// open an index
			string msg = "";
			if (index_file.Length > 0) 
			{
				if (File.Exists(index_file))
				{
					this.LoadNavigatorIndex(index_file);
					return;
				}
				msg = "Index file doesn't exist:\n\n";
				msg = msg + index_file + "     ";
			}
			else
			{
				msg = "\n" + index_name + " folder not found.";
			}

			// either folder or index file do not exist.
			App.ShowWarningBox(msg);
		}


		/// <summary>
		/// Both loaded flags are cleared first, so they stay false if parsing fails, the version is
		/// not recognised or the grid ends up empty.
		/// </summary>
		internal void LoadNavigatorIndex(string indexFullPath)
		{
			try
			{
				App.ComponentIndexLoaded = false;
				App.ProjectIndexLoaded = false;
                // allows for the index file to not be in a "Plot" folder
                CurrentNavigatorIndexFullPath = indexFullPath;
                // When GetProjectRoot returns its input unchanged, the folder holding the index
                // file is used instead; for example X\Y\SheetInfo.xml gives X\Y.
                NavigatorRootProjectFolder = App.SheetInfo.GetProjectRoot(indexFullPath);
                if (NavigatorRootProjectFolder == indexFullPath)
                {
                    DirectoryInfo di = new DirectoryInfo(indexFullPath);
                    NavigatorRootProjectFolder = di.Parent.FullName;
                }
				CurrentNavigatorIndex = new XmlDocument();
				CurrentNavigatorIndex.Load(indexFullPath);
				string version = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(CurrentNavigatorIndex, "/KeySheetFiles","version");
				string type = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(CurrentNavigatorIndex, "/KeySheetFiles","type");
				CurrentNavigatorIndexVersion = version;
				CurrentNavigatorIndexType = type;
				// Clear removes rows but keeps the tables and relations built in FormActivated.
				App.NavigatorDataSet.Clear();

				// The three version checks are separate ifs on exact strings; any other value, "2"
				// included, loads no rows, so the grid count below is 0 and the caption and flags
				// are left unchanged.
				if (version == "")
				{
					// Version1 just contains DGN rows
					App.Navigator.OpenIndex.Version1(App.NavigatorDataSet, CurrentNavigatorIndex);
				}

				if (version == "2.0")
				{
					// Version2 contains DGN and Model rows
					App.Navigator.OpenIndex.Version2(App.NavigatorDataSet, CurrentNavigatorIndex);
				}

                if (version == "3.0")
                {
                    // Version3 contains DGN, Model, and Sheet rows
                    App.Navigator.OpenIndex.Version3(App.NavigatorDataSet, CurrentNavigatorIndex);
                }

				tabControl1.SelectedIndex = 0;
				NavigatorView.DoLayout();

				// show index type in form caption
                System.Data.DataView dataView = (System.Data.DataView)NavigatorView.dataGrid1.DataSource;
				// The caption and the matching loaded flag are set only when the grid's bound
				// DataView has rows.
				if (dataView.Count > 0)
				{
					if (type == "component")
					{
						Text = "Sheet Navigator - Component Index";
						App.ComponentIndexLoaded = true;
					}
					else
					{
						Text = "Sheet Navigator - Project Index";
						App.ProjectIndexLoaded = true;
					}
				}
			}
			catch (System.Exception ex)
			{
				// After reporting, path and document are reset so StartRenumbering and
				// StartRevisionProcess refuse to start on a half-loaded index; errors during this
				// cleanup are ignored.
				App.ShowExceptionBox(ex);
				try 
				{
					CurrentNavigatorIndexFullPath = "";
					CurrentNavigatorIndex = null;
					App.NavigatorDataSet.Clear();
					NavigatorView.DoLayout();
				} 
				catch
				{
					// no code here
				}
			}
		}


		/// <summary>
		/// Like the File actions, this first saves or abandons pending sheet edits via
		/// ActivateNavigatorTab and stops if the user cancels.
		/// </summary>
		private void ShowViewBorderDefDialog()
		{
			if (!ActivateNavigatorTab()) return;
			// clear the status bar
			statusBarMsgPanel.Text = "";
			SheetBorderDefinitionsDialog = new ViewBorderDefDialog(App);
			App.ShowChildForm(SheetBorderDefinitionsDialog);
		}


		private void ShowHelpDialog()
		{
			// Shown with Show directly, not through App.ShowChildForm, using an embedded rich-text
			// resource.
			HelpDialog dlg = new HelpDialog(App, "BRIVABEX.Embedded_Documents.SheetInfo_Help.rtf", "General Instructions");
			dlg.Show();
		}


		private void ShowAboutDialog()
		{
			AboutDialog dlg = new AboutDialog(App);
			App.ShowChildForm(dlg);
		}


		/// <summary>
		/// Checks in order: an index must be loaded, pending sheet edits must not be cancelled, and
		/// the user must confirm the warning; only then does renumbering mode begin.
		/// </summary>
		private void StartRenumbering()
		{
			string msg;

			if (CurrentNavigatorIndex == null)
			{
				msg = "You need to open an index file from the File menu before\n";
				msg += "starting the renumbering process.";
				App.ShowMessageBox(msg);
				return;
			}

			if (!ActivateNavigatorTab()) return;
			string dt = "";
			try
			{
				// If the creation time can't be read, the date is simply left out of the warning.
				dt = File.GetCreationTime(CurrentNavigatorIndexFullPath).ToString("G");
			}
			catch
			{
				dt = "";
			}

			msg = "WARNING: Any changes made to sheet information after the index file was created\n";
			if (dt.Length > 0) msg = msg + "(" + dt + ") ";
			msg += "may be lost when renumbering.\n\n";
			msg += "If you aren't positive that the current index file is up to date, \n";
			msg += "then generate and open a new index file prior to starting the renumbering process.";
			string result = App.ShowMessageBox(msg, "Warning...", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation);
			if (result == "Cancel") return;

			// The navigator's auto-number checkbox is cleared when renumbering starts, then
			// DoLayout enables the renumbering menus and turns the form red.
			RenumberingMode = true;
			NavigatorView.chkAutoNumber.Checked = false;
			DoLayout();
		}


		/// <summary>
		/// Renumbering edits exist only in the in-memory dataset, so reloading the index from disk
		/// discards them; the reload also selects tab 0.
		/// </summary>
		private void CancelRenumbering()
		{
			RenumberingMode = false;
			DoLayout();
			// reload index to remove any renumbering changes
			LoadNavigatorIndex(this.CurrentNavigatorIndexFullPath);
		}


		/// <summary>
		/// Unlike CancelRenumbering, this does not reload the index, so the dataset keeps its
		/// current rows.
		/// </summary>
		internal void ExitRenumberingMode()
		{
			// Only called from the NavigatorView.VisibleChanged Event
			RenumberingMode = false;
			DoLayout();
		}


		/// <summary>
		/// Only opens the ApplyRenumbering dialog; this method does not clear RenumberingMode.
		/// </summary>
		private void FinishAndApplyRenumbering()
		{
			ApplyRenumbering childForm = new ApplyRenumbering(App);
			App.ShowChildForm(childForm);
		}


		/// <summary>
		/// Uses the same three checks as StartRenumbering but does not set RevisionMode itself; the
		/// RevisionDialog is opened with the level from App.Revisions.GetNextRevisionLevel.
		/// </summary>
		private void StartRevisionProcess()
		{
			string msg;

			if (CurrentNavigatorIndex == null)
			{
				msg = "You need to open an index file from the File menu before\n";
				msg += "starting the revision process.";
				App.ShowMessageBox(msg);
				return;
			}

			if (!ActivateNavigatorTab()) return;
			string dt = "";
			try
			{
				dt = File.GetCreationTime(CurrentNavigatorIndexFullPath).ToString("G");
			}
			catch
			{
				dt = "";
			}
			msg = "WARNING: Any changes made to sheet information after the index file was created\n";
			if (dt.Length > 0) msg = msg + "(" + dt + ") ";
			msg += "may be lost when revisioning.\n\n";
			msg += "If you aren't positive that the current index file is up to date, \n";
			msg += "then generate and open a new index file prior to starting the revision process.";
			string result = App.ShowMessageBox(msg, "Warning...", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation);
			if (result == "Cancel") return;

			// get the next revision level and display in the dialog
			string nextLevel = this.App.Revisions.GetNextRevisionLevel();
			RevisionDialog dlg = new RevisionDialog(App, nextLevel);
			App.ShowChildForm(dlg);
		}


		/// <summary>
		/// Revision selections exist only in the in-memory dataset, so reloading the index from
		/// disk resets them.
		/// </summary>
		private void CancelRevisionChanges()
		{
			RevisionMode = false;
			DoLayout();
			// reload index to remove any altered selections
			LoadNavigatorIndex(this.CurrentNavigatorIndexFullPath);  //Version2
		}


		/// <summary>
		/// Delegates entirely to App.LaunchProcess.Revisions; no mode flag or layout change happens
		/// here.
		/// </summary>
		private void FinishAndApplyRevisions()
		{
			this.App.LaunchProcess.Revisions.ApplyRevisionChanges();
		}


		internal void ExitRevisionMode()
		{
			RevisionMode = false;
			DoLayout();
		}


		/// <summary>
		/// The renumbering and revision branches are independent ifs, and the last branch runs only
		/// when both flags are false, restoring every menu item and the default colour. The
		/// renumbering branch leaves the revision apply and cancel items as they were.
		/// </summary>
		internal void DoLayout()
		{
			if (RenumberingMode)
			{
				// set status bar to RENUM
				statusBarRenum.Text = "RENUM";
				// enable RENUM actions, disable REVISION actions
				this.mnuRenumberingStart.Enabled = false;
				this.mnuRevisionsStart.Enabled = false;
				this.mnuRenumberingFinish.Enabled = true;
				//
				mnuEditSheets.Enabled = true;
				mnuEditSheetsPrefix.Enabled = true;
				mnuRenumbering.Enabled = true;
				mnuAutoNumbering.Enabled = true;
				//
				mnuRenumberingCancel.Enabled = true;
				mnuFileNew.Enabled = false;
				this.mnuFileOpenProject.Enabled = false;
				this.mnuFileOpenComponent.Enabled = false;
				// set color
				this.BackColor = Color.Red;
				// display the renumbering buttons, resize the datagrid
				NavigatorView.panRenumButtons.Visible = true;
				// The grid is made 85 pixels shorter than the view to leave room for the
				// renumbering button panel, and 50 pixels shorter when that panel is hidden.
				NavigatorView.dataGrid1.Height = NavigatorView.Height - 85;
			}
			else
			{
				NavigatorView.panRenumButtons.Visible = false;
				NavigatorView.dataGrid1.Height = NavigatorView.Height - 50;
			}
		
			if (RevisionMode)
			{
				// For example, RevisionNumber "03" shows "Rev03" in the owner-drawn panel.
				statusBarRenum.Text = "Rev"  + this.RevisionNumber;
				// enable REVISION actions, disable RENUM actions
				this.mnuRevisionsStart.Enabled = false;
				this.mnuRenumberingStart.Enabled = false;
				this.mnuRevisionsApply.Enabled = true;
				this.mnuRevisionsCancel.Enabled = true;
				this.mnuFileNew.Enabled = false;
				this.mnuFileOpenProject.Enabled = false;
				this.mnuFileOpenComponent.Enabled = false;
				// set color
				this.BackColor = Color.Red;
				// focus on the datagrid and select the first row
				NavigatorView.dataGrid1.Focus();
				// Selecting row 0 throws when the grid is empty; that case is ignored.
				try 
				{
					NavigatorView.dataGrid1.Select(0);
				}
				catch
				{}
			}
		
			if ((!RenumberingMode) && (!RevisionMode))
			{
				statusBarRenum.Text = "";
				this.mnuRevisionsStart.Enabled = true;
				this.mnuRevisionsApply.Enabled = false;
				this.mnuRevisionsCancel.Enabled = false;
				this.mnuRenumberingStart.Enabled = true;
				this.mnuRenumberingFinish.Enabled = false;
				this.mnuRenumberingCancel.Enabled = false;
				//
				mnuEditSheets.Enabled = false;
				mnuEditSheetsPrefix.Enabled = false;
				mnuRenumbering.Enabled = false;
				mnuAutoNumbering.Enabled = false;
				//
				this.mnuFileNew.Enabled = true;
				this.mnuFileOpenProject.Enabled = true;
				this.mnuFileOpenComponent.Enabled = true;
				this.BackColor = Control.DefaultBackColor;
			}
			// Both views are refreshed last so they read the flags set above.
			SingleView.RefreshInterface();
			NavigatorView.DoLayout();
		}


		/// <summary>
		/// Walks the DataView bound to the grid, so only rows that pass its current filter are
		/// cleared; the grid is then repainted.
		/// </summary>
		internal void ClearSelectedForRevisionFlags()
		{
			System.Data.DataView dataView = (System.Data.DataView)NavigatorView.dataGrid1.DataSource;
			for (int i=0; i < dataView.Count; i++)
			{
				dataView[i].Row["SelectedForRevision"] = false;
			}
			NavigatorView.dataGrid1.Refresh();
		}


		/// <summary>
		/// Removes every '-' and ' ', then rebuilds the string, putting a '-' before characters 6,
		/// 7 and 9 and stopping after character 10. Each inserted dash adds 1 to pos. For example,
		/// "ABCDEFGHIJKL" becomes "ABCDEF-G-HI-JK" and pos grows by 3, while "ABCDEFG" becomes
		/// "ABCDEF-G" with pos + 1. A null input throws inside the try and returns "", and a
		/// negative pos is raised to 0.
		/// </summary>
		internal string Format_FPI(string inVal, ref int pos)
		{
			// used as front end to SDM
			string outVal = "";
			try
			{
				string temp = "";
				for (int i=0; i < inVal.Length; i++)
				{
					if ((inVal.Substring(i,1) != "-") && (inVal.Substring(i,1) != " ")) temp += inVal.Substring(i,1);
				}
				for (int i=0; i < temp.Length; i++)
				{
					if ((i == 6) || (i == 7) || (i == 9))
					{
						pos = pos + 1;
						outVal += "-";
					}
					if (i > 10) break;
					outVal += temp.Substring(i,1);
				}
			}
			catch
			{
				outVal = "";
			}
			if (pos < 0) pos = 0;
			return outVal;
		}


		/// <summary>
		/// Only sets the check mark; unlike mnuAutoNumberingMode_Click, it does not pass the mode
		/// to NavigatorView.
		/// </summary>
		internal void SetAutoNumberingMode(bool mode)
		{
			this.mnuAutoNumberingMode.Checked = mode;
		}


		#region event routines


		private void SheetNavigator_Load(object sender, System.EventArgs e)
		{
			FormLoad();
		}


		private void SheetNavigator_Activated(object sender, System.EventArgs e)
		{
			FormActivated();
		}


		/// <summary>
		/// Attached only after the first activation; it applies the stored size pair of the tab
		/// just selected.
		/// </summary>
		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// this event fires when the user selects a different tab
			// it will resize the form between tab pages, but not on load
			handleSizeEvent = false;
			if (this.tabControl1.SelectedIndex == 0) 
			{
				this.Height = NavigatorHeight;
				this.Width = NavigatorWidth;
			}
			if (this.tabControl1.SelectedIndex == 1) 
			{
				this.Height = SingleHeight;
				this.Width = SingleWidth;
			}
			handleSizeEvent = true;
		}


		/// <summary>
		/// Stores the user's resize into the pair of the tab currently shown, unless a tab switch
		/// is in progress.
		/// </summary>
		private void SheetNavigator_SizeChanged(object sender, System.EventArgs e)
		{
			// record the Height only if not loading
			if (!handleSizeEvent) return;
			if (this.tabControl1.SelectedIndex == 0) 
			{
				this.NavigatorHeight = this.Height;
				this.NavigatorWidth = this.Width;
			}
			if (this.tabControl1.SelectedIndex == 1) 
			{
				this.SingleHeight = this.Height;
				this.SingleWidth = this.Width;
			}
		}


		/// <summary>
		/// An empty design-file path from the host closes App.StartupForm and lets this close go
		/// ahead. In every other case that reaches the end, e.Cancel is set, so this event never
		/// closes the form itself.
		/// </summary>
		private void SheetNavigator_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			// make sure we're in the correct design file
			string mdlFullPath = App.SendMessage("GetMdlFullPath");
			if (mdlFullPath == "")
			{
				// file is being unloaded, close the Navigator form
				App.StartupForm.Close();
				return;
			}
			//
			// Method called 1) when MicroStation closes; and 2) when user selects File>Exit
			//
			// no need to run if the form is closing already
			if (this.CancelFormClosing) 
			{
				e.Cancel = true;
				return;
			} 

			// user hasn't chosen to close the Navigator tool
			// check if Revision or Renumbering modes are active
			if (!AllowClose)
			{
				// check if Renumbering or Revision Modes are active
				if (this.RenumberingMode)
				{
					string msg, prompt, result;
					msg = "Closing Application...";
					prompt = "The application is closing while still in Renumbering Mode.   \n\n";
					prompt += "Select 'OK' to exit without saving changes.\n";
					prompt += "WARNING: All changes will be lost!\n";
					// OK continues toward the host close command and drops the renumbering
					// changes; Cancel keeps the form open.
					result = App.ShowMessageBox(prompt, msg, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, 2);
					if (result == "Cancel")
					{
						e.Cancel = true;
						return;
					}
				}
				if (this.RevisionMode)
                {
                    string msg, prompt, result;
                    msg = "Closing Application...";
                    prompt = "The application is closing while still in Revision Mode.   \n\n";
                    prompt += "Select 'OK' to exit without saving changes.\n";
                    prompt += "WARNING: All changes will be lost!\n";
                    result = App.ShowMessageBox(prompt, msg, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, 2);
                    if (result == "Cancel")
                    {
                        e.Cancel = true;
                        return;
                    }
                }
			}

            // MicroStation is closing, unload the CommandState app
            string result2 = App.SendMessage("CloseApplication");
            if (result2.Length > 0) App.ShowWarningBox(result2);  // show the new message
            e.Cancel = true;
		}


		/// <summary>
		/// Returns focus to the host window once the form has closed.
		/// </summary>
		private void SheetNavigator_Closed(object sender, System.EventArgs e)
		{
			App.SendMessage("SetMicroStationFocus");
		}


		/// <summary>
		/// Only panel 1, the owner-drawn statusBarRenum, is painted here. A red outline is always
		/// drawn; in either mode the panel is filled white with the panel text in bold red,
		/// otherwise it is filled with the default control colour.
		/// </summary>
		private void statusBar1_DrawItem(object sender, System.Windows.Forms.StatusBarDrawItemEventArgs sbdevent)
		{
			// Draws the Renumbering Status Bar Panel - index 1
			if (sbdevent.Index == 1)
			{
				Graphics g = sbdevent.Graphics;
				StatusBar sb = (StatusBar) sender;
				RectangleF rect;
				Font font;
				Rectangle r = sbdevent.Bounds;
				rect = new RectangleF(r.X, sbdevent.Bounds.Y, sbdevent.Bounds.Width, sbdevent.Bounds.Height);
				font = new Font(sb.Font, System.Drawing.FontStyle.Bold);
				g.DrawRectangle(p, sbdevent.Bounds);
				if ((this.RenumberingMode) || (this.RevisionMode))
				{
					sbdevent.Graphics.FillRectangle(brWhiteFontBrush, sbdevent.Bounds);
					g.DrawString(this.statusBarRenum.Text, font, brRedFontBrush, rect);
				} 
				else
				{
					sbdevent.Graphics.FillRectangle(brControlFontBrush, sbdevent.Bounds);
					g.DrawString("", font, brRedFontBrush, rect);
				}
			} 
		}


		#region Status Bar mouse events
		/// <summary>
		/// Menu Select handlers put a one-line hint in the message panel while an item is
		/// highlighted; the top-level menu handlers clear it.
		/// </summary>
		private void mnuFileNew_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Create a new project or component index";
		}

		private void mnuFileOpenProject_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Open the existing project index";
		}

		private void mnuFileOpenComponent_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Open the existing component folder index";
		}

		private void mnuFileExit_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Exit Sheet Navigator";
		}

		private void mnuEdit_Select(object sender, System.EventArgs e)
		{
			// clear the status bar
			this.statusBarMsgPanel.Text = "";
		}

		private void mnuEditSelectAll_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Select all sheets in Navigator view";
		}

		private void mnuEditSelectNone_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "De-select all sheets in Navigator view";
		}

		private void mnuViewCategoryView_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "View sheets by category";
		}

		private void mnuViewSingleView_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "View and edit selected sheet";
		}

		private void mnuRenumberingStart_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Start the renumbering process";
		}

		private void mnuSettingsSheetBorderDefinitions_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "View & edit sheet border search criteria";
		}

		private void mnuSettingsAllowAdvanced_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Enable advanced settings";
		}

		private void mnuCreateProjectSettings_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Create a new project-level settings XML document in the root project folder";
		}

		private void mnuChangeScreen_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Move Sheet Navigator to the other MicroStation application window";
		}

		private void mnuRenumberingFinish_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "End renumbering and apply changes";
		}

		private void mnuRenumberingCancel_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "End renumbering and cancel changes";
		}

		private void mnuHelpContents_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Display help file";
		}

		private void mnuHelpAbout_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Display program information";
		}

		private void mnuFile_Select(object sender, System.EventArgs e)
		{
			// clear the status bar
			this.statusBarMsgPanel.Text = "";
		}

		private void mnuView_Select(object sender, System.EventArgs e)
		{
			// clear the status bar
			this.statusBarMsgPanel.Text = "";
		}

		private void mnuRenumbering_Select(object sender, System.EventArgs e)
		{
			// clear the status bar
			this.statusBarMsgPanel.Text = "";
		}

		private void mnuHelp_Select(object sender, System.EventArgs e)
		{
			// clear the status bar
			this.statusBarMsgPanel.Text = "";
		}

		/// <summary>
		/// Attached to the Settings menu's Select event, not to the separator of the same name.
		/// </summary>
		private void menuItem1_Select(object sender, System.EventArgs e)
		{
			// clear the status bar
			this.statusBarMsgPanel.Text = "";
		}

		private void mnuRevisions_Select(object sender, System.EventArgs e)
		{
			// clear the status bar
			this.statusBarMsgPanel.Text = "";
		}

		private void mnuRevisionsStart_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Select a revision number and identify files to be revised.";
		}

		private void mnuRevisionsApply_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Apply revision number changes to all files.";
		}

		private void mnuRevisionsCancel_Select(object sender, System.EventArgs e)
		{
			this.statusBarMsgPanel.Text = "Cancel current changes to revision number flag.";
		}
		#endregion
		#endregion

		#region menu items


		private void mnuFileNew_Click(object sender, System.EventArgs e)
		{
			this.CreateNewIndex();
		}

		private void mnuFileOpenProject_Click(object sender, System.EventArgs e)
		{
			this.OpenProjectIndex();
		}

		private void mnuFileOpenComponent_Click(object sender, System.EventArgs e)
		{
			this.OpenComponentIndex();
		}

		private void mnuFileExit_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void mnuEditSelectAll_Click(object sender, System.EventArgs e)
		{
			NavigatorView.SelectAll();
		}

		private void mnuEditSelectNone_Click(object sender, System.EventArgs e)
		{
			NavigatorView.SelectNone();
		}

		private void mnuSelectByPrefix_Click(object sender, System.EventArgs e)
		{
			NavigatorView.SelectByPrefix();
		}

		private void mnuRevisionsApply_Click(object sender, System.EventArgs e)
		{
			FinishAndApplyRevisions();
		}

		private void mnuRevisionsCancel_Click(object sender, System.EventArgs e)
		{
			CancelRevisionChanges();
		}

		private void mnuRevisionsStart_Click(object sender, System.EventArgs e)
		{
			StartRevisionProcess();
		}

		private void mnuSettingsSheetBorderDefinitions_Click(object sender, System.EventArgs e)
		{
			ShowViewBorderDefDialog();
		}

		/// <summary>
		/// Toggles the flag and its check mark together, then refreshes the single-sheet view so it
		/// reflects the new setting.
		/// </summary>
		private void mnuSettingsAllowAdvanced_Click(object sender, System.EventArgs e)
		{
			if (!AllowAdvancedModifications)
			{
				this.AllowAdvancedModifications = true;
				this.mnuSettingsAllowAdvanced.Checked = true;
			}
			else
			{
				this.AllowAdvancedModifications = false;
				this.mnuSettingsAllowAdvanced.Checked = false;
			}
			SingleView.RefreshInterface();
		}

		private void mnuCreateProjectSettings_Click(object sender, System.EventArgs e)
		{
			CreateProjectSettings();
		}

		private void mnuCreateSiteSettings_Click(object sender, System.EventArgs e)
		{
			CreateSiteSettings();
		}

		private void mnuChangeScreen_Click(object sender, System.EventArgs e)
		{
			ChangeScreen();
		}

		private void mnuRenumberingStart_Click(object sender, System.EventArgs e)
		{
			StartRenumbering();
		}

		private void mnuRenumberingFinish_Click(object sender, System.EventArgs e)
		{
			FinishAndApplyRenumbering();
		}

		private void mnuRenumberingCancel_Click(object sender, System.EventArgs e)
		{
			CancelRenumbering();
		}

		private void mnuHelpContents_Click(object sender, System.EventArgs e)
		{
			ShowHelpDialog();
		}

		private void mnuHelpAbout_Click(object sender, System.EventArgs e)
		{
			ShowAboutDialog();
		}

		private void mnuSettings_Popup(object sender, System.EventArgs e)
		{
		}

		private void mnuEditSheets_Click(object sender, System.EventArgs e)
		{
			// The multi-edit and renumbering items that call App.Renumbering are enabled only
			// while DoLayout sees RenumberingMode.
			App.Renumbering.EditSheets();
		}

		private void mnuEditSheetsPrefix_Click(object sender, System.EventArgs e)
		{
			App.Renumbering.EditSheetsPrefix();
		}

		private void mnuIncrementSheets_Click(object sender, System.EventArgs e)
		{
			// Increment and decrement share MoveSheets and differ only in the direction value
			// passed.
			App.Renumbering.MoveSheets(Methods.Renumbering.MoveSheetsDirection.Add);
		}

		private void mnuDecrementSelectedSheets_Click(object sender, System.EventArgs e)
		{
			App.Renumbering.MoveSheets(Methods.Renumbering.MoveSheetsDirection.Subtract);
		}

		private void mnuInsertGaps_Click(object sender, System.EventArgs e)
		{
			InsertSheets childDlg = new InsertSheets(App);
			App.ShowChildForm(childDlg);
		}

		private void mnuRemoveGaps_Click(object sender, System.EventArgs e)
		{
			RemoveSheets childDlg = new RemoveSheets(App);
			App.ShowChildForm(childDlg);
		}

		private void mnuSequenceSheets_Click(object sender, System.EventArgs e)
		{
			SequenceSheets childDlg = new SequenceSheets(App);
			App.ShowChildForm(childDlg);
		}

		/// <summary>
		/// Toggles the check mark, then passes the new state to NavigatorView.
		/// </summary>
		private void mnuAutoNumberingMode_Click(object sender, System.EventArgs e)
		{
			this.mnuAutoNumberingMode.Checked = !this.mnuAutoNumberingMode.Checked;
			NavigatorView.SetAutoNumberingMode(this.mnuAutoNumberingMode.Checked);
		}

		private void mnuSetSheetOrder_Click(object sender, System.EventArgs e)
		{
			AutoNumberSheetOrder childDlg = new AutoNumberSheetOrder(App);
			App.ShowChildForm(childDlg);
		}

		private void mnuApplyAutoNumbering_Click(object sender, System.EventArgs e)
		{
			AutoNumberSheets childDlg = new AutoNumberSheets(App);
			App.ShowChildForm(childDlg);
		}

		/// <summary>
		/// Recomputed each time the submenu opens: Set Sheet Order and Apply Auto Numbering are
		/// enabled only while Auto Numbering Mode is checked.
		/// </summary>
		private void mnuAutoNumbering_Popup(object sender, System.EventArgs e)
		{
			if (this.mnuAutoNumberingMode.Checked)
			{
				this.mnuSetSheetOrder.Enabled = true;
				this.mnuApplyAutoNumbering.Enabled = true;
			}
			else
			{
				this.mnuSetSheetOrder.Enabled = false;
				this.mnuApplyAutoNumbering.Enabled = false;
			}
		}
		#endregion
	}
}
