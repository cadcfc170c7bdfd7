/*
 * Hosts the sheet index user interface: a two-tab form whose first tab holds a NavigatorView
 * listing every sheet of a loaded XML index and whose second holds a SingleSheetView for editing
 * one sheet, both sharing App.NavigatorDataSet. The constructor only builds controls, and
 * Initialize must run once before anything else, because it creates the data set tables and both
 * views that nearly every other method touches. LoadNavigatorIndex parses an index file into that
 * data set, choosing a reader by the version attribute on the root element. Renumbering and
 * revision work are modal states held in RenumberingMode and RevisionMode. DoLayout turns those
 * flags into enabled menus, a red form background, the owner-drawn status panel and the grid
 * height. Most menu handlers only post a hint to the status bar or pass the request on to App
 * services and child forms.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo.ChildForms;
using BRIVABEX.SheetInfo.Views;

namespace BRIVABEX.SheetInfo.Forms
{
	/// <summary>
	/// Main window of the tool; other classes reach its state, such as the loaded index, through
	/// App.MainForm.
	/// </summary>
	internal class SheetNavigator : Form
	{
		/// <summary>
		/// Shared application object through which every service, dialog, message box and the
		/// navigator data set is reached.
		/// </summary>
		internal Application App;
        /// <summary>
        /// Both views are null until Initialize creates them, so DoLayout and the menu handlers
        /// must not run before that.
        /// </summary>
        internal NavigatorView NavigatorView;
		internal SingleSheetView SingleView;

		/// <summary>
		/// Replaced with a new dialog each time ShowViewBorderDefDialog runs.
		/// </summary>
		internal ViewBorderDefDialog SheetBorderDefinitionsDialog;
		/// <summary>
		/// Null until a load succeeds, and reset to null when a load fails; StartRenumbering,
		/// StartRevisionProcess and component index generation refuse to run while it is null.
		/// </summary>
		internal XmlDocument CurrentNavigatorIndex;
		/// <summary>
		/// Kept so that CancelRenumbering and CancelRevisionChanges can discard in-memory edits by
		/// loading the same file again.
		/// </summary>
		internal string CurrentNavigatorIndexFullPath = "";
		/// <summary>
		/// Taken from the version attribute of the root KeySheetFiles element; an empty value
		/// selects the version 1 reader.
		/// </summary>
		internal string CurrentNavigatorIndexVersion = "";
		/// <summary>
		/// Taken from the type attribute of the root element; only the exact value "component"
		/// marks a component index, and any other value is treated as a project index.
		/// </summary>
		internal string CurrentNavigatorIndexType = "";
		/// <summary>
		/// The project root for the loaded index, or the folder that contains the index file when
		/// GetProjectRoot returns the path unchanged.
		/// </summary>
		internal string NavigatorRootProjectFolder = "";
		/// <summary>
		/// Set by StartRenumbering and cleared by the cancel and exit methods; it drives DoLayout,
		/// the status panel colours and the warning shown on close.
		/// </summary>
		internal bool RenumberingMode;
			
		/// <summary>
		/// Shown in the status panel as "Rev" followed by this value, so the default gives "Rev00".
		/// </summary>
		internal string RevisionNumber = "00";
		/// <summary>
		/// None of the methods here set it to true; they only clear it, while DoLayout, painting
		/// and FormClosing read it.
		/// </summary>
		internal bool RevisionMode;
		internal bool UpdateSheetNumberReferences = true;

		/// <summary>
		/// Toggled from the Settings menu, after which the single sheet view is refreshed to
		/// reflect it.
		/// </summary>
		internal bool AllowAdvancedModifications = false;		
		
		/// <summary>
		/// When true, FormClosing lets the close go ahead without prompts and without unloading the
		/// application.
		/// </summary>
		internal bool AllowClose = false;
		/// <summary>
		/// When true, FormClosing vetoes every close request before any other check.
		/// </summary>
		internal bool CancelFormClosing = false;
		internal bool UpdateCurrentDesignFileOnly = false;

		/// <summary>
		/// Window size remembered for the Navigator tab and restored whenever that tab is selected;
		/// SizeChanged updates it.
		/// </summary>
		int NavigatorWidth = 737;
		int NavigatorHeight = 398;

		/// <summary>
		/// Window size remembered for the Sheet Edit tab, handled the same way as the Navigator
		/// size.
		/// </summary>
		int SingleWidth = 737;
		int SingleHeight = 398;
		/// <summary>
		/// Cleared while a tab change resizes the form, so the resize is not recorded against the
		/// wrong tab.
		/// </summary>
		bool handleSizeEvent = true;

		#region Windows Form Designer generated Fields

		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuFileExit;
		private System.Windows.Forms.MenuItem mnuRenumberingStart;
		private System.Windows.Forms.MenuItem mnuRenumberingFinish;
		private System.Windows.Forms.MenuItem menuItem12;
		private System.Windows.Forms.MenuItem mnuRenumberingCancel;
		private System.Windows.Forms.MenuItem mnuHelp;
		private System.Windows.Forms.MenuItem mnuHelpContents;
		private System.Windows.Forms.MenuItem menuItem16;
		private System.Windows.Forms.MenuItem mnuHelpAbout;
		private System.Windows.Forms.OpenFileDialog openFileDialog1;
		private System.Windows.Forms.SaveFileDialog saveFileDialog1;
		internal System.Windows.Forms.StatusBarPanel statusBarMsgPanel;
		private System.Windows.Forms.StatusBarPanel statusBarRenum;
		private System.Windows.Forms.StatusBar statusBar1;

		internal System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private System.Windows.Forms.MenuItem mnuSettingsSheetBorderDefinitions;
		private System.Windows.Forms.MenuItem mnuRevisions;
		private System.Windows.Forms.MenuItem mnuRevisionsStart;
		private System.Windows.Forms.MenuItem mnuRevisionsApply;
		private System.Windows.Forms.MenuItem menuItem6;
		private System.Windows.Forms.MenuItem mnuRevisionsCancel;
		private System.Windows.Forms.MenuItem mnuEdit;
		private System.Windows.Forms.MenuItem mnuEditSelectAll;
		private System.Windows.Forms.MenuItem mnuEditSelectNone;
		private System.Windows.Forms.MenuItem mnuSettingsAllowAdvanced;
		private System.Windows.Forms.MenuItem mnuSettings;
		private System.Windows.Forms.MenuItem mnuFileNew;
		private System.Windows.Forms.MenuItem mnuFileOpenProject;
		private System.Windows.Forms.MenuItem mnuFileOpenComponent;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuItem4;

		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Red pen and the brushes used to paint the owner-drawn status panel; Dispose releases
		/// them whatever the value of disposing.
		/// </summary>
		private System.Drawing.Pen p = new System.Drawing.Pen(System.Drawing.Color.Red);
		private SolidBrush brRedFontBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Red);
		private SolidBrush brWhiteFontBrush = new System.Drawing.SolidBrush(System.Drawing.Color.White);
        private SolidBrush brControlFontBrush = new System.Drawing.SolidBrush(System.Windows.Forms.Control.DefaultBackColor);
        private MenuItem menuItem5;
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
        private MenuItem mnuGeneratePrintSet;
        private MenuItem menuItem7;
        private MenuItem mnuGenerateComponentIndexFiles;
		#endregion

		/// <summary>
		/// Marks the main form as not yet initialized, so that the later Initialize call builds the
		/// data set and views; it does not call Initialize itself.
		/// </summary>
		internal SheetNavigator(Application app)
			{
			//
			// Required for Windows Form Designer support
			//
			this.App = app;

            App.MainFormInitialized = false;
			InitializeComponent();
			}

		/// <summary>
		/// Releases designer components only on explicit disposal, but always disposes the pen and
		/// brushes this form created.
		/// </summary>
		protected override void Dispose( bool disposing )
			{
			if( disposing )
				{
				if( components != null ) components.Dispose();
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
            this.menuItem5 = new System.Windows.Forms.MenuItem();
            this.mnuGeneratePrintSet = new System.Windows.Forms.MenuItem();
            this.mnuGenerateComponentIndexFiles = new System.Windows.Forms.MenuItem();
            this.menuItem7 = new System.Windows.Forms.MenuItem();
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
            this.menuItem5,
            this.mnuGeneratePrintSet,
            this.mnuGenerateComponentIndexFiles,
            this.menuItem7,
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
            this.mnuFileOpenProject.Text = "Open &Project Sheet Index";
            this.mnuFileOpenProject.Select += new System.EventHandler(this.mnuFileOpenProject_Select);
            this.mnuFileOpenProject.Click += new System.EventHandler(this.mnuFileOpenProject_Click);
            // 
            // mnuFileOpenComponent
            // 
            this.mnuFileOpenComponent.Index = 3;
            this.mnuFileOpenComponent.Text = "Open &Component Sheet Index";
            this.mnuFileOpenComponent.Select += new System.EventHandler(this.mnuFileOpenComponent_Select);
            this.mnuFileOpenComponent.Click += new System.EventHandler(this.mnuFileOpenComponent_Click);
            // 
            // menuItem5
            // 
            this.menuItem5.Index = 4;
            this.menuItem5.Text = "-";
            // 
            // mnuGeneratePrintSet
            // 
            this.mnuGeneratePrintSet.Index = 5;
            this.mnuGeneratePrintSet.Text = "&Generate Print Set";
            this.mnuGeneratePrintSet.Select += new System.EventHandler(this.mnuGeneratePrintSet_Select);
            this.mnuGeneratePrintSet.Click += new System.EventHandler(this.mnuGeneratePrintSet_Click);
            // 
            // mnuGenerateComponentIndexFiles
            // 
            this.mnuGenerateComponentIndexFiles.Index = 6;
            this.mnuGenerateComponentIndexFiles.Text = "Generate Component Index &Files";
            this.mnuGenerateComponentIndexFiles.Select += new System.EventHandler(this.mnuGenerateComponentIndexFiles_Select);
            this.mnuGenerateComponentIndexFiles.Click += new System.EventHandler(this.mnuGenerateComponentIndexFiles_Click);
            // 
            // menuItem7
            // 
            this.menuItem7.Index = 7;
            this.menuItem7.Text = "-";
            // 
            // mnuFileExit
            // 
            this.mnuFileExit.Index = 8;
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
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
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

		private void FormLoad()
			{
			}

		/// <summary>
		/// Forwards activation to App only after Initialize has finished; any exception is shown in
		/// a box and not thrown.
		/// </summary>
		private void FormActivated()
			{
			try
				{
				if ( App.MainFormInitialized )
					App.MainFormActivated();
				}
			catch( Exception ex )
				{
				App.ShowExceptionBox( ex );
				}
			}

		/// <summary>
		/// One-time setup, guarded by App.MainFormInitialized, so later calls return at once.
		/// </summary>
		internal void Initialize()
			{
			if ( App.MainFormInitialized ) return;

			try
				{
				// The Sheet Edit tab is selected before the SelectedIndexChanged handler is
				// attached, so this first selection does not swap in the stored Navigator size.
				this.tabControl1.SelectedIndex = 1;
				this.Height = SingleHeight;
				this.Width = SingleWidth;
				// The size and tab handlers are attached only after the initial size is applied.
				this.SizeChanged +=new EventHandler(SheetNavigator_SizeChanged);
				this.tabControl1.SelectedIndexChanged +=new EventHandler(tabControl1_SelectedIndexChanged);

				// setup the data set for the Navigator index
				//
				App.NavigatorDataSet = new DataSet( "Navigator" );
				// Tables are built before the relations that join them, and the sheet expressions
				// come last, since relations and expression columns need the tables in place.
				App.Navigator.BuildDataSet.BuildDgnTable();
				App.Navigator.BuildDataSet.BuildModelTable();
				App.Navigator.BuildDataSet.BuildSheetTable();
				App.Navigator.BuildDataSet.BuildDgnModelRelation();
				App.Navigator.BuildDataSet.BuildModelSheetRelation();
				App.Navigator.BuildDataSet.BuildDgnSheetRelation();
				App.Navigator.BuildDataSet.BuildSheetTableExpressions();

				// Create tab pages for each view and add to tab pages
				//
				NavigatorView = new NavigatorView(App);
				NavigatorView.Visible = true;
				NavigatorView.Dock = DockStyle.Fill;
				this.tabControl1.TabPages[0].Controls.Add(NavigatorView);

				SingleView = new SingleSheetView(App);
				SingleView.Visible = true;
				SingleView.Dock = DockStyle.Fill;
				this.tabControl1.TabPages[1].Controls.Add(SingleView);

				// initialize the two views
				//
				DoLayout();
				SingleView.LoadSheets(false);
				}
			catch( Exception ex )
				{
				App.ShowExceptionBox( ex );
				}

			// Set even when setup threw, so a failed setup is not tried again on the next call.
			App.MainFormInitialized = true;
			}

		/// <summary>
		/// Asks the host which application window is active: a reply of "1" switches to window 0,
		/// and any other reply switches to window 1. It then passes this form's handle so the host
		/// window owns it, and moves the form to 10,10.
		/// </summary>
		private void ChangeScreen()
			{
			string o = App.SendMessage("GetApplicationWindow");
			if (o == "1")
				App.SendMessage("SetApplicationWindow:0");
			else	App.SendMessage("SetApplicationWindow:1");
				
			App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
			this.Location = new System.Drawing.Point(10,10);
			}

		private void CreateProjectSettings()
			{
			App.Settings.CreateProjectSettingsDocument();
			}

		private void CreateSiteSettings()
		{
			App.Settings.CreateSiteSettingsDocument();
		}

		#region ActivateNavigatorTab
		/// <summary>
		/// Gate used before opening, creating or starting any process: unsaved edits in the single
		/// view are saved first, and if the user cancels, false is returned so the caller stops.
		/// </summary>
		internal bool ActivateNavigatorTab()
			{
			int ret = SingleView.SaveChanges();
			if ( ret == SingleView.CANCEL ) return false;

			SingleView.RefreshInterface();
			tabControl1.SelectedIndex = 0;

			return true;
			}
		#endregion

		#region ActivateSheetEditTab
		/// <summary>
		/// Only switches tabs; unlike ActivateNavigatorTab it never saves and always returns true.
		/// </summary>
		internal bool ActivateSheetEditTab()
			{
			this.tabControl1.SelectedIndex = 1;

			return true;
			}
		#endregion

		#region CreateNewIndex
		private void CreateNewIndex()
			{
			if( !ActivateNavigatorTab() ) return;

			BRIVABEX.SheetInfo.ChildForms.CreateNewIndex c = new BRIVABEX.SheetInfo.ChildForms.CreateNewIndex( App );
			App.ShowChildForm( c );
			}
		#endregion

		#region CreateNewComponentIndex
		/// <summary>
		/// Opens the same new-index dialog as CreateNewIndex, then calls SelectComponentIndex on it
		/// once ShowChildForm returns.
		/// </summary>
		private void CreateNewComponentIndex()
			{
			if (!ActivateNavigatorTab()) return;

			BRIVABEX.SheetInfo.ChildForms.CreateNewIndex c = new BRIVABEX.SheetInfo.ChildForms.CreateNewIndex(App);
			App.ShowChildForm(c);
			c.SelectComponentIndex();
			}
		#endregion

		#region OpenProjectIndex
		internal void OpenProjectIndex()
			{
			if ( !ActivateNavigatorTab() ) return;
			// Paths are refreshed before ProjectIndexPath is read.
			App.SheetInfo.SetProjectPaths();

			OpenIndex( "Project", App.ProjectIndexPath );
			}
		#endregion

		#region OpenComponentIndex
		/// <summary>
		/// Opens the component index, but first offers to rebuild it when the project index is
		/// newer.
		/// </summary>
		internal void OpenComponentIndex()
			{
			if( !ActivateNavigatorTab() ) return;

			// get the path to the first project directory
			App.SheetInfo.SetProjectPaths();

			// prompt to create a new component index folder if the project index file is newer than the component index file
			//
			try
				{
				// The timestamps are compared only when both files exist. For example, a project
				// index written at 10:05 UTC and a component index written at 10:00 UTC give
				// CompareTo > 0, and the prompt is shown.
				if(File.Exists(App.ProjectIndexPath) && File.Exists(App.ComponentIndexPath))
					{
					System.DateTime dt1 = File.GetLastWriteTimeUtc(App.ProjectIndexPath);
					System.DateTime dt2 = File.GetLastWriteTimeUtc(App.ComponentIndexPath);
					if(dt1.CompareTo(dt2) > 0)
						{
						string txt1 = "The existing project index file is newer than the component index file.\n\n";
						txt1 += "Would you like to create a new component index file?";

						string r = App.ShowQuestionBox(txt1, "Update Component Index File?", MessageBoxButtons.YesNoCancel);
						// Cancel opens nothing, Yes builds a new component index instead of
						// opening the old one, and No falls through to open the existing file.
						if(r == "Cancel") return;
						if(r == "Yes")
							{
							this.CreateNewComponentIndex();
							return;
							}
						}
					}
				}
			catch{}
			// Any exception from the timestamp check is swallowed, so the existing component index
			// is still opened.
			OpenIndex( "Component", App.ComponentIndexPath );
			}
		#endregion

		/// <summary>
		/// An empty path means the folder lookup failed. For example, ("Project", "") warns
		/// "Project folder not found." An existing file is loaded, and a missing file produces a
		/// warning that includes its path.
		/// </summary>
		private void OpenIndex(string index_name, string index_file)
			{
			string m = "";
			if(index_file.Length > 0)
				{
				if( File.Exists(index_file) )
					{
					LoadNavigatorIndex(index_file);
					return;
					}
				else
					{
					m = "Index file doesn't exist:\n\n";
					m = m + index_file + "     ";
					}
				}
			else
				{
				m = "\n" + index_name + " folder not found.";
				}
			App.ShowWarningBox( m );
			}

		#region OpenNavigatorIndex
		/// <summary>
		/// Loads an index file into App.NavigatorDataSet and shows it on the Navigator tab.
		/// </summary>
		internal void LoadNavigatorIndex(string indexFullPath)
			{
			try
				{
				// Both loaded flags are cleared first, so they stay false if the load throws or
				// yields no rows.
				App.ComponentIndexLoaded = false;
				App.ProjectIndexLoaded = false;

				this.CurrentNavigatorIndexFullPath = indexFullPath;
				NavigatorRootProjectFolder = App.SheetInfo.GetProjectRoot(indexFullPath);
				if(NavigatorRootProjectFolder == indexFullPath)
					{
					// DirectoryInfo.Parent of the file path gives the folder that holds the file;
					// for example, a path ending in idx\SheetInfo.xml gives the idx folder.
					DirectoryInfo di = new DirectoryInfo(indexFullPath);
					NavigatorRootProjectFolder = di.Parent.FullName;
					}

				CurrentNavigatorIndex = new XmlDocument();
				CurrentNavigatorIndex.Load( indexFullPath );
				string v = XmlHelper.GetAttributeValue( CurrentNavigatorIndex, "/KeySheetFiles", "version" );
				string t = XmlHelper.GetAttributeValue( CurrentNavigatorIndex, "/KeySheetFiles", "type" );
				CurrentNavigatorIndexVersion = v;
				CurrentNavigatorIndexType = t;

				// clear out existing data
				App.NavigatorDataSet.Clear();
				if ( v == "" ) App.Navigator.OpenIndex.Version1( App.NavigatorDataSet, CurrentNavigatorIndex );
				if ( v == "2.0" ) App.Navigator.OpenIndex.Version2( App.NavigatorDataSet, CurrentNavigatorIndex );
				if ( v == "3.0" ) App.Navigator.OpenIndex.Version3( App.NavigatorDataSet, CurrentNavigatorIndex );

				tabControl1.SelectedIndex = 0;
				NavigatorView.DoLayout();

				// The grid's data source is expected to be a DataView; its row count decides
				// whether the index counts as loaded.
				DataView dv = (DataView) NavigatorView.dataGrid1.DataSource;
				if(dv.Count > 0)
					{
					if(t == "component")
						{
						this.Text = "Sheet Navigator - Component Index";
						App.ComponentIndexLoaded = true;
						}
					else
						{
						this.Text = "Sheet Navigator - Project Index";
						App.ProjectIndexLoaded = true;
						}
					}
				}
			catch( Exception ex )
				{
				App.ShowExceptionBox( ex );
				// The failure path drops the path and document and empties the grid. Errors during
				// this cleanup are ignored so the first error box stays the only one shown.
				try
					{
					CurrentNavigatorIndexFullPath = "";
					CurrentNavigatorIndex = null;
					App.NavigatorDataSet.Clear();
					NavigatorView.DoLayout();
					}
				catch {}
				}

			}
		#endregion

		/// <summary>
		/// Saves pending single-sheet edits, clears the status hint, then opens a new border
		/// definitions dialog.
		/// </summary>
		private void ShowViewBorderDefDialog()
			{
			if( !ActivateNavigatorTab() ) return ;

			this.statusBarMsgPanel.Text = "";

			SheetBorderDefinitionsDialog = new ViewBorderDefDialog( App );
			App.ShowChildForm( SheetBorderDefinitionsDialog );
			}

		/// <summary>
		/// Closes any help window still open before creating one from the embedded help resource,
		/// so this method leaves at most one open.
		/// </summary>
		private void ShowHelpDialog()
			{
			if (App.HelpForm != null)
				{
				App.HelpForm.Close();
				}

			App.HelpForm = new HelpDialog(App, "BRIVABEX.Embedded_Documents.SheetInfo_Help.rtf", "General Instructions");
			App.HelpForm.Show();
			}

		private void ShowAboutDialog()
			{
			BRIVABEX.SheetInfo.ChildForms.AboutDialog a = new BRIVABEX.SheetInfo.ChildForms.AboutDialog( App );
			App.ShowChildForm( a );
			}

		#region StartRenumbering
		/// <summary>
		/// Enters renumbering mode only when an index is loaded, pending edits are saved and the
		/// user accepts the warning.
		/// </summary>
		private void StartRenumbering()
			{
			string m = "";
			if ( this.CurrentNavigatorIndex == null )
				{
				m = "You need to open an index file from the File menu before\n";
				m += "starting the renumbering process.";

				App.ShowMessageBox( m );
				return;
				}

			if( !ActivateNavigatorTab() ) return;

			// Let user know that this is a dangerous process
			//

			string x = "";
			try
				{
				// Shows the index file's creation time in the general ("G") date and time format.
				// If the time cannot be read, the text is empty and the parenthesised time is left
				// out of the warning.
				x = File.GetCreationTime( this.CurrentNavigatorIndexFullPath ).ToString("G");
				}
			catch
				{
				x = "";
				}

			m = "WARNING: Any changes made to sheet information after the index file was created\n";
			if(x.Length > 0) m = m + "(" + x + ") ";

			m = m + "may be lost when renumbering.\n\n";
			m = m + "If you aren't positive that the current index file is up to date, \n";
			m = m + "then generate and open a new index file prior to starting the renumbering process.";

			string r = App.ShowMessageBox( m, "Warning...", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation );
			if ( r == "Cancel" ) return;

			// The navigator's auto-number check box is cleared on entry, and DoLayout then enables
			// the renumbering menus.
			this.RenumberingMode = true;
			this.NavigatorView.chkAutoNumber.Checked = false;
			DoLayout();
			}
		#endregion

		#region CancelRenumbering
		/// <summary>
		/// Discards in-memory renumbering edits by loading the index file from disk again after
		/// leaving the mode.
		/// </summary>
		private void CancelRenumbering()
			{
			this.RenumberingMode = false;
			DoLayout();

			LoadNavigatorIndex( this.CurrentNavigatorIndexFullPath );
			}
		#endregion

		#region ExitRenumberingMode
		/// <summary>
		/// Leaves renumbering mode without loading the file again, so the current in-memory data is
		/// kept.
		/// </summary>
		internal void ExitRenumberingMode()
			{
			this.RenumberingMode = false;
			DoLayout();
			}
		#endregion

		#region FinishAndApplyRenumbering
		/// <summary>
		/// Opens the apply dialog only; RenumberingMode is not cleared here.
		/// </summary>
		private void FinishAndApplyRenumbering()
			{
			BRIVABEX.SheetInfo.ChildForms.ApplyRenumbering arn = new BRIVABEX.SheetInfo.ChildForms.ApplyRenumbering( App );
			App.ShowChildForm( arn );
			}
		#endregion

		#region StartRevisionProcess
		/// <summary>
		/// Same checks and warning as StartRenumbering; it then asks App.Revisions for the next
		/// revision level and passes it to the revision dialog. RevisionMode is not set here.
		/// </summary>
		private void StartRevisionProcess()
			{
			string m = "";
			if ( this.CurrentNavigatorIndex == null )
				{
				m = "You need to open an index file from the File menu before\n";
				m += "starting the revision process.";

				App.ShowMessageBox( m );
				return;
				}

			if( !ActivateNavigatorTab() ) return;

			// Let user know that this is a dangerous process
			//

			string x = "";
			try
				{
				x = File.GetCreationTime( this.CurrentNavigatorIndexFullPath ).ToString("G");
				}
			catch
				{
				x = "";
				}

			m = "WARNING: Any changes made to sheet information after the index file was created\n";
			if(x.Length > 0) m = m + "(" + x + ") ";

			m = m + "may be lost when revisioning.\n\n";
			m = m + "If you aren't positive that the current index file is up to date, \n";
			m = m + "then generate and open a new index file prior to starting the revision process.";

			string r = App.ShowMessageBox( m, "Warning...", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation );
			if ( r == "Cancel" ) return;

			string s = App.Revisions.GetNextRevisionLevel();
			RevisionDialog rd = new RevisionDialog( App, s );
			App.ShowChildForm( rd );
			}
		#endregion

		#region CancelRevisionChanges
		/// <summary>
		/// Leaves revision mode and loads the index from disk again, dropping unsaved revision
		/// flags.
		/// </summary>
		private void CancelRevisionChanges()
			{
			this.RevisionMode = false;
			DoLayout();

			LoadNavigatorIndex( this.CurrentNavigatorIndexFullPath );
			}
		#endregion

		#region FinishAndApplyRevisions
		private void FinishAndApplyRevisions()
			{
			App.LaunchProcess.Revisions.ApplyRevisionChanges();
			}
		#endregion

		#region ExitRevisionMode
		internal void ExitRevisionMode()
			{
			this.RevisionMode = false;
			DoLayout();
			}
		#endregion

		/// <summary>
		/// Turns RenumberingMode and RevisionMode into menu states, form colour, status panel text
		/// and grid height, then refreshes both views.
		/// </summary>
		internal void DoLayout()
			{
			if ( RenumberingMode )
				{
				this.statusBarRenum.Text = "RENUM";
				mnuRenumberingStart.Enabled = false;
				mnuRevisionsStart.Enabled = false;

				mnuRenumberingFinish.Enabled = true;
				mnuEditSheets.Enabled = true;
				mnuEditSheetsPrefix.Enabled = true;
				mnuRenumbering.Enabled = true;
				mnuAutoNumbering.Enabled = true;
				mnuRenumberingCancel.Enabled = true;
				mnuFileNew.Enabled = false;
				mnuFileOpenProject.Enabled = false;
				mnuFileOpenComponent.Enabled = false;
				mnuGeneratePrintSet.Enabled = false;

				// In renumbering mode the grid is 85 pixels shorter than the view to make room for
				// the renumbering button panel; otherwise it is 50 shorter. For example, a 400
				// pixel view gives a 315 pixel grid in the mode and 350 outside it.
				this.BackColor = Color.Red;
				NavigatorView.panRenumButtons.Visible = true;
				NavigatorView.dataGrid1.Height = (NavigatorView.Height - 85);
				}
			else
				{
				NavigatorView.panRenumButtons.Visible = false;
				NavigatorView.dataGrid1.Height = (NavigatorView.Height - 50);
				}

			if(RevisionMode)
				{
				this.statusBarRenum.Text = "Rev" + this.RevisionNumber;
				mnuRevisionsStart.Enabled = false;
				mnuRenumberingStart.Enabled = false;

				mnuRevisionsApply.Enabled = true;
				mnuRevisionsCancel.Enabled = true;
				mnuFileNew.Enabled = false;
				mnuFileOpenProject.Enabled = false;
				mnuFileOpenComponent.Enabled = false;
				mnuGeneratePrintSet.Enabled = false;
				this.BackColor = Color.Red;
				// Focuses the grid and selects its first row; the exception that Select(0) can
				// raise, for example on an empty grid, is ignored.
				NavigatorView.dataGrid1.Focus();
				try
					{
					NavigatorView.dataGrid1.Select(0);
					}
				catch
					{
					}
				}

			// Only this branch enables the start items and the File menu again, so they stay
			// disabled while either mode is on.
			if ( !RenumberingMode && !RevisionMode )
				{
				this.statusBarRenum.Text = "";
				mnuRevisionsStart.Enabled = true;
				mnuRevisionsApply.Enabled = false;
				mnuRevisionsCancel.Enabled = false;

				mnuRenumberingStart.Enabled = true;
				mnuRenumberingFinish.Enabled = false;
				mnuEditSheets.Enabled = false;
				mnuEditSheetsPrefix.Enabled = false;
				mnuRenumbering.Enabled = false;
				mnuAutoNumbering.Enabled = false;
				mnuRenumberingCancel.Enabled = false;
				mnuFileNew.Enabled = true;
				mnuFileOpenProject.Enabled = true;
				mnuFileOpenComponent.Enabled = true;
				mnuGeneratePrintSet.Enabled = true;

				this.BackColor = System.Windows.Forms.Control.DefaultBackColor;
				}
				
			SingleView.RefreshInterface();

			NavigatorView.DoLayout();
			}

		/// <summary>
		/// Clears the SelectedForRevision column through the grid's DataView, so only rows that
		/// pass its current filter are reset.
		/// </summary>
		internal void ClearSelectedForRevisionFlags()
			{
			DataView dv = (DataView) this.NavigatorView.dataGrid1.DataSource;
			for ( int i = 0; i < dv.Count; i++ )
				{
				dv[i].Row["SelectedForRevision"] = false;
				}
			this.NavigatorView.dataGrid1.Refresh();
			}

		#region Format_FPI
		/// <summary>
		/// Strips dashes and spaces, keeps at most 11 characters and inserts a dash before
		/// positions 6, 7 and 9, adding one to the caller's pos for each dash. For example, "123
		/// 456-78901" gives "123456-7-89-01" and raises pos by 3.
		/// </summary>
		internal string Format_FPI( string inVal, ref int pos )
			{
			// Called to validate the FPI number
			//
			string tempVal = "";
			string outVal = "";
			try
				{
				for ( int i = 0; i < inVal.Length; i++ )
					{
					if ( inVal.Substring(i,1) != "-" && inVal.Substring(i,1) != " " )
						{
						tempVal += inVal.Substring(i,1);
						}
					}

				for ( int i = 0; i < tempVal.Length; i++ )
					{
					if( i == 6 || i == 7 || i == 9 )
						{
						pos++;
						outVal += "-";
						}
					// The check comes after the dash insertion, but position 11 is not a dash
					// position, so the limit never adds a trailing dash.
					if ( i > 10 ) break;
					outVal += tempVal.Substring( i, 1 );
					}
				}
			catch
				{
				outVal = "";
				}
			// A negative pos from the caller is raised to 0.
			if ( pos < 0 ) pos = 0;

			return outVal;
			}
		#endregion

		/// <summary>
		/// Sets only the menu check mark and does not forward to NavigatorView, unlike
		/// mnuAutoNumberingMode_Click.
		/// </summary>
		internal void SetAutoNumberingMode( bool mode )
			{
			mnuAutoNumberingMode.Checked = mode;
			}

		#region Form Events

		private void SheetNavigator_Load(object sender, System.EventArgs e)
			{
			FormLoad();
			}

		private void SheetNavigator_Activated(object sender, System.EventArgs e)
			{
			FormActivated();
			}

		/// <summary>
		/// Applies the stored size of the newly selected tab; handleSizeEvent is cleared around the
		/// resize so SizeChanged does not save it under the other tab.
		/// </summary>
		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
			{
			handleSizeEvent = false;
			if(this.tabControl1.SelectedIndex == 0)
				{
				this.Height = NavigatorHeight;
				this.Width = NavigatorWidth;
				}
			if(this.tabControl1.SelectedIndex == 1)
				{
				this.Height = SingleHeight;
				this.Width = SingleWidth;
				}
			handleSizeEvent = true;
			}

		/// <summary>
		/// Records a resize made by the user against whichever tab is currently selected.
		/// </summary>
		private void SheetNavigator_SizeChanged(object sender, System.EventArgs e)
			{
			if (!handleSizeEvent) return;

			if(this.tabControl1.SelectedIndex == 0)
				{
				NavigatorHeight = this.Height;
				NavigatorWidth = this.Width;
				}
			if(this.tabControl1.SelectedIndex == 1)
				{
				SingleHeight = this.Height;
				SingleWidth = this.Width;
				}
			}

		/// <summary>
		/// Checks run in a fixed order: the veto flag, then AllowClose, then a warning for each
		/// active mode.
		/// </summary>
		private void SheetNavigator_FormClosing(object sender, FormClosingEventArgs e)
			{
			if ( CancelFormClosing )
				{
				e.Cancel = true;
				return;
				}

			if( AllowClose ) return;

			if ( RenumberingMode )
				{
				string c = "Closing Application...";
				string m = "The application is closing while still in Renumbering Mode.   \n\n";
				m += "Select 'OK' to exit without saving changes.\n";
				m += "WARNING: All changes will be lost!\n";

				string r = App.ShowMessageBox( m, c, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, 2 );
				if ( r == "Cancel" )
					{
					e.Cancel = true;
					return;
					}
				}
			if ( RevisionMode )
				{
				string c = "Closing Application...";
				string m = "The application is closing while still in Revision Mode.   \n\n";
				m += "Select 'OK' to exit without saving changes.\n";
				m += "WARNING: All changes will be lost!\n";

				string r = App.ShowMessageBox( m, c, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, 2 );
				if ( r == "Cancel" )
					{
					e.Cancel = true;
					return;
					}
				}

			// Every close that gets this far is cancelled, and shutdown is left to
			// App.UnloadMdlApp.
			e.Cancel = true;
			App.UnloadMdlApp();
			}

		/// <summary>
		/// Asks the host to take focus back once the form has closed.
		/// </summary>
		private void SheetNavigator_Closed(object sender, System.EventArgs e)
			{
			App.SendMessage("SetMicroStationFocus");
			}
		#endregion
		
		/// <summary>
		/// Paints only panel index 1, the statusBarRenum panel, which is owner-drawn. It uses a red
		/// border, then a white background with bold red mode text while either mode is on, or the
		/// default control colour otherwise.
		/// </summary>
		private void statusBar1_DrawItem(object sender, StatusBarDrawItemEventArgs sbdevent)
			{
			// The following code draws the status panel text in red while in Renumbering or Revision mode
			//
			if(sbdevent.Index == 1)	// Is it the Renumbering status panel?
				{
				Graphics g = sbdevent.Graphics;		// Create a graphics object
				StatusBar sb = (StatusBar) sender;		// Create a pointer to the status bar
	       	 
				// create the display rectangle
				RectangleF arect;
				Rectangle rect2 = sbdevent.Bounds;

				arect = new RectangleF(rect2.X , sbdevent.Bounds.Y, sbdevent.Bounds.Width , rect2.Height);
				Font f = new Font(sb.Font , FontStyle.Bold);
		        
				// draw the border
				g.DrawRectangle(p, sbdevent.Bounds);
				
				if ( RenumberingMode || RevisionMode)
					{
					// draw the cell background in white
					sbdevent.Graphics.FillRectangle( brWhiteFontBrush, sbdevent.Bounds );

					// draw the cell text in red
					g.DrawString( statusBarRenum.Text, f, brRedFontBrush, arect);
					}
				else
					{
					// draw the cell background in gray
					sbdevent.Graphics.FillRectangle( brControlFontBrush, sbdevent.Bounds );

					// don't display text for non-renumbering mode
					g.DrawString( "", f, brRedFontBrush, arect);
					}
				}
			}

		/// <summary>
		/// Each Select handler puts a hint for the highlighted menu item in statusBarMsgPanel; the
		/// handlers for top-level menus clear the hint.
		/// </summary>
		private void mnuFileNew_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Create a new project or component index";
		}

		private void mnuFileOpenProject_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Open the existing project index";
		}

		private void mnuFileOpenComponent_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Open the existing component folder index";
		}

		private void mnuGeneratePrintSet_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Create a new print set in Print Organizer";
		}

		private void mnuFileExit_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Exit Sheet Navigator";
		}

		private void mnuEdit_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
		}

		private void mnuEditSelectAll_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Select all sheets in Navigator view";
		}

		private void mnuEditSelectNone_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "De-select all sheets in Navigator view";
		}

		private void mnuViewCategoryView_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "View sheets by category";
		}

		private void mnuViewSingleView_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "View and edit selected sheet";
		}

		private void mnuRenumberingStart_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Start the renumbering process";
		}

		private void mnuSettingsSheetBorderDefinitions_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "View & edit sheet border search criteria";
		}

		private void mnuSettingsAllowAdvanced_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Enable advanced settings";
		}

		private void mnuCreateProjectSettings_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Create a new project-level settings XML document in the root project folder";
		}

		private void mnuChangeScreen_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Move Sheet Navigator to the other MicroStation application window";
		}

		private void mnuRenumberingFinish_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "End renumbering and apply changes";
		}

		private void mnuRenumberingCancel_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "End renumbering and cancel changes";
		}

		private void mnuHelpContents_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Display help file";
		}

		private void mnuHelpAbout_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Display program information";
		}

		private void mnuFile_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
		}

		private void mnuView_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
		}

		private void mnuRenumbering_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
		}
		private void mnuHelp_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
		}

		private void menuItem1_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
		}
		private void mnuRevisions_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
		}

		private void mnuRevisionsStart_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Select a revision number and identify files to be revised.";
		}

		private void mnuRevisionsApply_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Apply revision number changes to all files.";
		}

		private void mnuRevisionsCancel_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Cancel current changes to revision number flag.";
		}

		private void mnuGenerateComponentIndexFiles_Select(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "Generate selected component indexes in Excel";
			}

		#region Menu Events

		/// <summary>
		/// Click handlers here are thin wrappers around the private methods above or around App
		/// services.
		/// </summary>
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
			this.NavigatorView.SelectAll();
			}

		private void mnuEditSelectNone_Click(object sender, System.EventArgs e)
			{
			this.NavigatorView.SelectNone();
			}

		private void mnuSelectByPrefix_Click(object sender, System.EventArgs e)
			{
			this.NavigatorView.SelectByPrefix();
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
		/// Keeps the flag and the check mark in step, then refreshes the single view so it reflects
		/// the new setting.
		/// </summary>
		private void mnuSettingsAllowAdvanced_Click(object sender, System.EventArgs e)
			{
			if ( !this.AllowAdvancedModifications )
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


		private void mnuGeneratePrintSet_Click(object sender, System.EventArgs e)
			{
			App.SheetInfo.PrintOrganizer_CreatePrintSet();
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

		/// <summary>
		/// The items under the renumbering submenus are enabled only while DoLayout is in
		/// renumbering mode; their handlers clear the hint and pass the work to App.Renumbering or
		/// a child form.
		/// </summary>
		private void mnuEditSheets_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			App.Renumbering.EditSheets();
		}

		private void mnuEditSheetsPrefix_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			App.Renumbering.EditSheetsPrefix();
		}

		private void mnuIncrementSheets_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			// The direction value tells MoveSheets whether to increment or decrement the selected
			// sheets.
			App.Renumbering.MoveSheets( BRIVABEX.SheetInfo.Methods.Renumbering.MoveSheetsDirection.Add );
		}

		private void mnuDecrementSelectedSheets_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			App.Renumbering.MoveSheets( BRIVABEX.SheetInfo.Methods.Renumbering.MoveSheetsDirection.Subtract );
		}

		private void mnuInsertGaps_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			BRIVABEX.SheetInfo.ChildForms.InsertSheets insertSheets = new BRIVABEX.SheetInfo.ChildForms.InsertSheets( App );
			App.ShowChildForm( insertSheets );
		}

		private void mnuRemoveGaps_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			BRIVABEX.SheetInfo.ChildForms.RemoveSheets removeSheets = new BRIVABEX.SheetInfo.ChildForms.RemoveSheets( App );
			App.ShowChildForm( removeSheets );
		}

		private void mnuSequenceSheets_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			BRIVABEX.SheetInfo.ChildForms.SequenceSheets sequenceSheets = new BRIVABEX.SheetInfo.ChildForms.SequenceSheets( App );
			App.ShowChildForm( sequenceSheets );
		}

		/// <summary>
		/// Flips the check mark first, then passes the new state to the navigator view.
		/// </summary>
		private void mnuAutoNumberingMode_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			mnuAutoNumberingMode.Checked = !mnuAutoNumberingMode.Checked;
			NavigatorView.SetAutoNumberingMode( mnuAutoNumberingMode.Checked );
		}

		private void mnuSetSheetOrder_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			BRIVABEX.SheetInfo.ChildForms.AutoNumberSheetOrder autoNumberSheetOrder = new BRIVABEX.SheetInfo.ChildForms.AutoNumberSheetOrder( App );
			App.ShowChildForm( autoNumberSheetOrder );
		}

		private void mnuApplyAutoNumbering_Click(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			BRIVABEX.SheetInfo.ChildForms.AutoNumberSheets autoNumberSheets = new BRIVABEX.SheetInfo.ChildForms.AutoNumberSheets( App );
			App.ShowChildForm( autoNumberSheets );
		}
		/// <summary>
		/// Runs each time the submenu opens, so Set Sheet Order and Apply Auto Numbering follow the
		/// current check mark of the mode item.
		/// </summary>
		private void mnuAutoNumbering_Popup(object sender, System.EventArgs e)
		{
			statusBarMsgPanel.Text = "";
			if ( mnuAutoNumberingMode.Checked )
				{
				mnuSetSheetOrder.Enabled = true;
				mnuApplyAutoNumbering.Enabled = true;
				}
			else
				{
				mnuSetSheetOrder.Enabled = false;
				mnuApplyAutoNumbering.Enabled = false;
				}
		}

	/// <summary>
	/// The generator form is created before the index check, but it is shown only when App.MainForm
	/// has a loaded index; otherwise a message explains that an index must be opened first.
	/// </summary>
	private void mnuGenerateComponentIndexFiles_Click(object sender, System.EventArgs e)
	{
		statusBarMsgPanel.Text = "";
		BRIVABEX.SheetInfo.ChildForms.GenerateComponentIndexFiles gcif = new GenerateComponentIndexFiles(this.App);
		if(App.MainForm.CurrentNavigatorIndex == null)
			{
			string m = "";
			m += "You need to open an index file from the File menu before\n";
			m += "component index files can be generated.";

			App.ShowMessageBox( m );
			return;
			}
		App.ShowChildForm( gcif );
	}
		#endregion Menu Events
		}
	}
