/*
 * Hosts the editor window, which shows one of three panels (main, toolbar, tab list) in a
 * fill-docked container and swaps the form's main menu to match. LoadPanel is the single switching
 * path: it closes the current panel, which resets the menu to the main one and refreshes item
 * enable states, then builds the new panel and records its name in CurrentPanelName, which the
 * other methods compare against. Most menu handlers forward to ToolbarPanel or TabListPanel.
 * Licensing flags on App decide which main-menu items are enabled. Closing the form either exits
 * the application or, when started from a DLL, hides the form and cancels the close.
 */
using System;
using System.Drawing;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using DevComponents.DotNetBar2;

using APP.Bradelio.Editor.Panels;
using APP.Bradelio.Editor.Panels.ToolbarPanel;
using APP.Bradelio.Editor.Panels.TabListEditorPanel;
using BRIVABEX.Helpers;
using BRIVABEX.Dialogs;

namespace APP.Bradelio.Editor
{
	/// <summary>
	/// Most handlers below reach panels through App.Editor rather than through this, so they assume
	/// App.Editor is this same form.
	/// </summary>
	internal class EditorForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Shared application object that supplies licensing flags, folder paths, user settings
		/// input and the exit and messaging calls.
		/// </summary>
		internal Application App;
		/// <summary>
		/// Holds the recent-file lists that MM_File_Popup and MM_File_Popup_Tablist read, and is
		/// saved in CustomizeForm_FormClosing.
		/// </summary>
		internal EditorUserSettings UserSettings;

		/// <summary>
		/// At most one of these three panel fields is non-null at a time, because CloseCurrentPanel
		/// nulls the active one before LoadPanel creates the next.
		/// </summary>
		internal MainPanel MainPanel;
		internal ToolbarPanel ToolbarPanel;
		internal TabListEditorPanel TabListPanel;

		/// <summary>
		/// One of "", "MainPanel", "ToolbarPanel" or "TabListPanel". LoadPanel uses it to skip
		/// reloading the panel already shown, and LoadInterface uses it to apply licensing only on
		/// the main panel.
		/// </summary>
		internal string CurrentPanelName = "";

		// Main Menu System for each panel (Main, Toobar, TabList)

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.StatusBar statusBar1;

		/// <summary>
		/// Menu shown with the main panel. MM2 belongs to the toolbar panel and MM5 to the tab list
		/// panel. SetMainMenu selects MM3 for "MenuEditor" and MM4 for "ButtonEditor".
		/// </summary>
		private System.Windows.Forms.MainMenu MM1_MainPanel;
		private System.Windows.Forms.MenuItem separator5;

		private System.Windows.Forms.MenuItem MM1_FILE;
		private System.Windows.Forms.MenuItem MM1_FileOpenMenu;
		private System.Windows.Forms.MenuItem MM1_FileExit;

		private System.Windows.Forms.MenuItem MM1_HELP;
		private System.Windows.Forms.MenuItem MM1_HelpAbout;

		private System.Windows.Forms.MainMenu MM3_MenuPanel;
		private System.Windows.Forms.MenuItem MM3_HELP;
		private System.Windows.Forms.MenuItem MM3_HelpAbout;

		private System.Windows.Forms.MenuItem MM3_FileClose;
		private System.Windows.Forms.MenuItem MM3_FileExit;
		private System.Windows.Forms.MenuItem separator10;
		private System.Windows.Forms.MenuItem MM3_FileOpen;
		private System.Windows.Forms.MenuItem MM3_FileNewMenu;
		private System.Windows.Forms.MenuItem MM3_FileSave;
		private System.Windows.Forms.MenuItem MM3_FileSaveAs;
		private System.Windows.Forms.MenuItem MM3_FILE;

		private System.Windows.Forms.MenuItem MM3_EDIT;
		private System.Windows.Forms.MenuItem separator21;
		/// <summary>
		/// Edit items the panels may need to toggle are declared internal, while purely structural
		/// items stay private.
		/// </summary>
		internal System.Windows.Forms.MenuItem MM3_EditDelete;
		private System.Windows.Forms.MenuItem MM3_EditNewCommand;
		private System.Windows.Forms.MenuItem MM3_EditNewSeparator;

		internal System.Windows.Forms.MenuItem MM3_InsertNewCommandBefore;
		internal System.Windows.Forms.MenuItem MM3_InsertNewCommandAfter;
		internal System.Windows.Forms.MenuItem MM3_AppendNewCommandChild;
		internal System.Windows.Forms.MenuItem MM3_PrependNewCommandChild;

		private System.Windows.Forms.MenuItem separator1;

		internal System.Windows.Forms.MenuItem MM3_InsertNewSeparatorBefore;
		internal System.Windows.Forms.MenuItem MM3_InsertNewSeparatorAfter;
		private System.Windows.Forms.MenuItem separator4;
		internal System.Windows.Forms.MenuItem MM3_AppendNewSeparatorChild;
		internal System.Windows.Forms.MenuItem MM3_PrependNewSeparatorChild;

		internal System.Windows.Forms.MenuItem MM3_EditCopy;
		private System.Windows.Forms.MenuItem separator3;
		private System.Windows.Forms.MenuItem MM3_EditNewSubMenu;
		internal System.Windows.Forms.MenuItem MM3_InsertNewSubMenuBefore;
		internal System.Windows.Forms.MenuItem MM3_InsertNewSubMenuAfter;
		private System.Windows.Forms.MenuItem separator8;
		internal System.Windows.Forms.MenuItem MM3_AppendNewSubMenuChild;
		internal System.Windows.Forms.MenuItem MM3_PrependNewSubMenuChild;
		private System.Windows.Forms.MenuItem MM1_DISTRIBUTOR;
		private System.Windows.Forms.MenuItem MM1_Distributor_Licensing;
		private System.Windows.Forms.MenuItem MM1_Distributor_Install;
		private System.Windows.Forms.MenuItem MM1_Distributor_Uninstall;
		private System.Windows.Forms.MenuItem separator16;
		private System.Windows.Forms.MenuItem MM1_Distributor_LockFiles;
		private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
		internal System.Windows.Forms.MenuItem MM3_ShowExampleMenu;
		private System.Windows.Forms.MenuItem separator6;
		private System.Windows.Forms.MenuItem MM1_FileOpenButton;

		internal System.Windows.Forms.MainMenu MM4_ButtonPanel;
		private System.Windows.Forms.MenuItem MM4_FILE;
		private System.Windows.Forms.MenuItem MM4_FileOpen;
		private System.Windows.Forms.MenuItem MM4_FileClose;
		private System.Windows.Forms.MenuItem separator12;
		private System.Windows.Forms.MenuItem MM4_FileExit;
		private System.Windows.Forms.MenuItem MM4_HELP;
		private System.Windows.Forms.MenuItem MM4_HelpAbout;
		private System.Windows.Forms.MenuItem MM4_FileNewMenu;
		private System.Windows.Forms.MenuItem MM4_FileSave;
		private System.Windows.Forms.MenuItem MM4_FileSaveAs;
		private System.Windows.Forms.MenuItem separator11;
		private System.Windows.Forms.MainMenu MM2_ToolbarPanel;
		private System.Windows.Forms.MenuItem MM2_File;
		private System.Windows.Forms.MenuItem MM2_FileOpen;
		private System.Windows.Forms.MenuItem separator14;
		private System.Windows.Forms.MenuItem MM2_FileSave;
		private System.Windows.Forms.MenuItem MM2_FileSaveAs;
		private System.Windows.Forms.MenuItem separator18;
		private System.Windows.Forms.MenuItem MM2_FileClose;
		private System.Windows.Forms.MenuItem MM2_FileExit;
		private System.Windows.Forms.MenuItem MM2_HELP;
		private System.Windows.Forms.MenuItem MM2_HelpAbout;
		private System.Windows.Forms.MenuItem MM2_FileNewMenu;
		private System.Windows.Forms.MenuItem MM2_FileNewButton;
		private System.Windows.Forms.MenuItem separator7;
		private System.Windows.Forms.MenuItem MM2_FileSaveAll;
		private System.Windows.Forms.MenuItem separator2;
		private System.Windows.Forms.MenuItem MM1_FileToobarEditor;
		private System.Windows.Forms.MenuItem separator15;
		private System.Windows.Forms.MenuItem MM2_FileCloseDocument;
		private System.Windows.Forms.MenuItem separator17;
		private System.Windows.Forms.MenuItem MM3_FileNewButton;
		private System.Windows.Forms.MenuItem separator19;
		private System.Windows.Forms.MenuItem MM3_FileSaveAll;
		private System.Windows.Forms.MenuItem separator24;
		private System.Windows.Forms.MenuItem MM3_FileCloseDocument;
		private System.Windows.Forms.MenuItem separator20;
		private System.Windows.Forms.MenuItem MM4_FileNewButton;
		private System.Windows.Forms.MenuItem separator22;
		private System.Windows.Forms.MenuItem separator23;
		private System.Windows.Forms.MenuItem MM4_FileSaveAll;
		private System.Windows.Forms.MenuItem MM4_FileCloseDocument;
		private System.Windows.Forms.MenuItem separator27;
		private System.Windows.Forms.MenuItem separator9;
		private System.Windows.Forms.MenuItem MM1_HelpDocumentation;
		private System.Windows.Forms.MenuItem MM1_UserGuide;
		private System.Windows.Forms.MenuItem MM1_AdminGuide;
		private System.Windows.Forms.MenuItem MM1_ContentGuide;
		private System.Windows.Forms.MenuItem separator29;
		private System.Windows.Forms.MenuItem MM2_HelpDocumentation;
		private System.Windows.Forms.MenuItem MM2_UserGuide;
		private System.Windows.Forms.MenuItem MM2_AdminGuide;
		private System.Windows.Forms.MenuItem MM2_ContentGuide;
		private System.Windows.Forms.MenuItem separator31;
		private System.Windows.Forms.MenuItem MM3_HelpDocumentation;
		private System.Windows.Forms.MenuItem MM3_UserGuide;
		private System.Windows.Forms.MenuItem MM3_AdminGuide;
		private System.Windows.Forms.MenuItem MM3_ContentGuide;
		private System.Windows.Forms.MenuItem separator33;
		private System.Windows.Forms.MenuItem MM4_HelpDocumentation;
		private System.Windows.Forms.MenuItem MM4_UserGuide;
		private System.Windows.Forms.MenuItem MM4_AdminGuide;
		private System.Windows.Forms.MenuItem MM4_ContentGuide;
		private System.Windows.Forms.MenuItem separator35;
		private System.Windows.Forms.MainMenu MM5_TabListPanel;
		private System.Windows.Forms.MenuItem MM5_FILE;
		private System.Windows.Forms.MenuItem separator36;
		private System.Windows.Forms.MenuItem MM5_FileOpen;
		private System.Windows.Forms.MenuItem separator38;
		private System.Windows.Forms.MenuItem MM5_FileSave;
		private System.Windows.Forms.MenuItem MM5_FileSaveAs;
		private System.Windows.Forms.MenuItem separator41;
		private System.Windows.Forms.MenuItem MM5_FileNew;
		private System.Windows.Forms.MenuItem separator46;
		private System.Windows.Forms.MenuItem MM5_FileExit;
		private System.Windows.Forms.MenuItem MM5_HELP;
		private System.Windows.Forms.MenuItem MM5_HelpDocumentation;
		private System.Windows.Forms.MenuItem MM5_UserGuide;
		private System.Windows.Forms.MenuItem MM5_AdminGuide;
		private System.Windows.Forms.MenuItem MM5_ContentGuide;
		private System.Windows.Forms.MenuItem separator53;
		private System.Windows.Forms.MenuItem MM5_HelpAbout;
		internal System.Windows.Forms.MenuItem MM3_EditPasteBefore;
		internal System.Windows.Forms.MenuItem MM3_EditPasteAfter;
		internal System.Windows.Forms.MenuItem MM3_EditCut;
		/// <summary>
		/// Each Open Recent submenu starts empty and is refilled every time its File menu pops up.
		/// </summary>
		internal System.Windows.Forms.MenuItem MM2_FileOpenRecent;
		internal System.Windows.Forms.MenuItem MM3_FileOpenRecent;
		internal System.Windows.Forms.MenuItem MM4_FileOpenRecent;
		internal System.Windows.Forms.MenuItem MM5_FileOpenRecent;
		private System.Windows.Forms.MenuItem MM5_FileCloseDocument;
		private System.Windows.Forms.MenuItem MM5_FileClose;
		private System.Windows.Forms.MenuItem MM1_FileTabListEditor;
		private System.Windows.Forms.MenuItem MM1_FileOpenTabList;
		/// <summary>
		/// Fill-docked host; every panel is added here and removed with Controls.Clear when it
		/// closes.
		/// </summary>
		private System.Windows.Forms.Panel panMain;

		/// <summary>
		/// UserSettings is built from App before InitializeComponent, so it already exists by the
		/// time any menu event can fire.
		/// </summary>
		internal EditorForm(Application app)
		{
			App = app;
			// Must come before InitializeComponent, since the menu popups built there read the
			// recent-file lists from UserSettings.
			UserSettings = new EditorUserSettings(App);

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Only the managed disposal pass releases components, which owns the five MainMenu
			// objects created in InitializeComponent.
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the five menu trees and wires their handlers. Exit, About and the three guide
		/// items share one handler each across all menus, and the toolbar, menu and button File
		/// menus share MM_File_Popup. The form starts with MM5_TabListPanel as its menu, but
		/// CustomizeForm_Load replaces it almost at once by loading the main panel.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditorForm));
			this.statusBar1 = new System.Windows.Forms.StatusBar();
			this.panMain = new System.Windows.Forms.Panel();
			this.MM1_MainPanel = new System.Windows.Forms.MainMenu(this.components);
			this.MM1_FILE = new System.Windows.Forms.MenuItem();
			this.MM1_FileToobarEditor = new System.Windows.Forms.MenuItem();
			this.MM1_FileTabListEditor = new System.Windows.Forms.MenuItem();
			this.separator15 = new System.Windows.Forms.MenuItem();
			this.MM1_FileOpenMenu = new System.Windows.Forms.MenuItem();
			this.MM1_FileOpenButton = new System.Windows.Forms.MenuItem();
			this.MM1_FileOpenTabList = new System.Windows.Forms.MenuItem();
			this.separator5 = new System.Windows.Forms.MenuItem();
			this.MM1_FileExit = new System.Windows.Forms.MenuItem();
			this.MM1_DISTRIBUTOR = new System.Windows.Forms.MenuItem();
			this.MM1_Distributor_Licensing = new System.Windows.Forms.MenuItem();
			this.MM1_Distributor_Install = new System.Windows.Forms.MenuItem();
			this.MM1_Distributor_Uninstall = new System.Windows.Forms.MenuItem();
			this.separator16 = new System.Windows.Forms.MenuItem();
			this.MM1_Distributor_LockFiles = new System.Windows.Forms.MenuItem();
			this.MM1_HELP = new System.Windows.Forms.MenuItem();
			this.MM1_HelpDocumentation = new System.Windows.Forms.MenuItem();
			this.MM1_UserGuide = new System.Windows.Forms.MenuItem();
			this.MM1_AdminGuide = new System.Windows.Forms.MenuItem();
			this.MM1_ContentGuide = new System.Windows.Forms.MenuItem();
			this.separator29 = new System.Windows.Forms.MenuItem();
			this.MM1_HelpAbout = new System.Windows.Forms.MenuItem();
			this.MM3_MenuPanel = new System.Windows.Forms.MainMenu(this.components);
			this.MM3_FILE = new System.Windows.Forms.MenuItem();
			this.MM3_FileNewMenu = new System.Windows.Forms.MenuItem();
			this.MM3_FileNewButton = new System.Windows.Forms.MenuItem();
			this.separator19 = new System.Windows.Forms.MenuItem();
			this.MM3_FileOpen = new System.Windows.Forms.MenuItem();
			this.MM3_FileOpenRecent = new System.Windows.Forms.MenuItem();
			this.separator10 = new System.Windows.Forms.MenuItem();
			this.MM3_FileSave = new System.Windows.Forms.MenuItem();
			this.MM3_FileSaveAs = new System.Windows.Forms.MenuItem();
			this.separator6 = new System.Windows.Forms.MenuItem();
			this.MM3_FileSaveAll = new System.Windows.Forms.MenuItem();
			this.separator24 = new System.Windows.Forms.MenuItem();
			this.MM3_FileCloseDocument = new System.Windows.Forms.MenuItem();
			this.MM3_FileClose = new System.Windows.Forms.MenuItem();
			this.separator20 = new System.Windows.Forms.MenuItem();
			this.MM3_FileExit = new System.Windows.Forms.MenuItem();
			this.MM3_EDIT = new System.Windows.Forms.MenuItem();
			this.MM3_EditNewSubMenu = new System.Windows.Forms.MenuItem();
			this.MM3_InsertNewSubMenuBefore = new System.Windows.Forms.MenuItem();
			this.MM3_InsertNewSubMenuAfter = new System.Windows.Forms.MenuItem();
			this.separator8 = new System.Windows.Forms.MenuItem();
			this.MM3_AppendNewSubMenuChild = new System.Windows.Forms.MenuItem();
			this.MM3_PrependNewSubMenuChild = new System.Windows.Forms.MenuItem();
			this.MM3_EditNewCommand = new System.Windows.Forms.MenuItem();
			this.MM3_InsertNewCommandBefore = new System.Windows.Forms.MenuItem();
			this.MM3_InsertNewCommandAfter = new System.Windows.Forms.MenuItem();
			this.separator1 = new System.Windows.Forms.MenuItem();
			this.MM3_AppendNewCommandChild = new System.Windows.Forms.MenuItem();
			this.MM3_PrependNewCommandChild = new System.Windows.Forms.MenuItem();
			this.MM3_EditNewSeparator = new System.Windows.Forms.MenuItem();
			this.MM3_InsertNewSeparatorBefore = new System.Windows.Forms.MenuItem();
			this.MM3_InsertNewSeparatorAfter = new System.Windows.Forms.MenuItem();
			this.separator4 = new System.Windows.Forms.MenuItem();
			this.MM3_AppendNewSeparatorChild = new System.Windows.Forms.MenuItem();
			this.MM3_PrependNewSeparatorChild = new System.Windows.Forms.MenuItem();
			this.separator21 = new System.Windows.Forms.MenuItem();
			this.MM3_EditCut = new System.Windows.Forms.MenuItem();
			this.MM3_EditCopy = new System.Windows.Forms.MenuItem();
			this.MM3_EditPasteBefore = new System.Windows.Forms.MenuItem();
			this.MM3_EditPasteAfter = new System.Windows.Forms.MenuItem();
			this.separator9 = new System.Windows.Forms.MenuItem();
			this.MM3_EditDelete = new System.Windows.Forms.MenuItem();
			this.separator3 = new System.Windows.Forms.MenuItem();
			this.MM3_ShowExampleMenu = new System.Windows.Forms.MenuItem();
			this.MM3_HELP = new System.Windows.Forms.MenuItem();
			this.MM3_HelpDocumentation = new System.Windows.Forms.MenuItem();
			this.MM3_UserGuide = new System.Windows.Forms.MenuItem();
			this.MM3_AdminGuide = new System.Windows.Forms.MenuItem();
			this.MM3_ContentGuide = new System.Windows.Forms.MenuItem();
			this.separator33 = new System.Windows.Forms.MenuItem();
			this.MM3_HelpAbout = new System.Windows.Forms.MenuItem();
			this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
			this.MM4_ButtonPanel = new System.Windows.Forms.MainMenu(this.components);
			this.MM4_FILE = new System.Windows.Forms.MenuItem();
			this.MM4_FileNewMenu = new System.Windows.Forms.MenuItem();
			this.MM4_FileNewButton = new System.Windows.Forms.MenuItem();
			this.separator22 = new System.Windows.Forms.MenuItem();
			this.MM4_FileOpen = new System.Windows.Forms.MenuItem();
			this.MM4_FileOpenRecent = new System.Windows.Forms.MenuItem();
			this.separator12 = new System.Windows.Forms.MenuItem();
			this.MM4_FileSave = new System.Windows.Forms.MenuItem();
			this.MM4_FileSaveAs = new System.Windows.Forms.MenuItem();
			this.separator23 = new System.Windows.Forms.MenuItem();
			this.MM4_FileSaveAll = new System.Windows.Forms.MenuItem();
			this.separator11 = new System.Windows.Forms.MenuItem();
			this.MM4_FileCloseDocument = new System.Windows.Forms.MenuItem();
			this.MM4_FileClose = new System.Windows.Forms.MenuItem();
			this.separator27 = new System.Windows.Forms.MenuItem();
			this.MM4_FileExit = new System.Windows.Forms.MenuItem();
			this.MM4_HELP = new System.Windows.Forms.MenuItem();
			this.MM4_HelpDocumentation = new System.Windows.Forms.MenuItem();
			this.MM4_UserGuide = new System.Windows.Forms.MenuItem();
			this.MM4_AdminGuide = new System.Windows.Forms.MenuItem();
			this.MM4_ContentGuide = new System.Windows.Forms.MenuItem();
			this.separator35 = new System.Windows.Forms.MenuItem();
			this.MM4_HelpAbout = new System.Windows.Forms.MenuItem();
			this.MM2_ToolbarPanel = new System.Windows.Forms.MainMenu(this.components);
			this.MM2_File = new System.Windows.Forms.MenuItem();
			this.MM2_FileNewMenu = new System.Windows.Forms.MenuItem();
			this.MM2_FileNewButton = new System.Windows.Forms.MenuItem();
			this.separator2 = new System.Windows.Forms.MenuItem();
			this.MM2_FileOpen = new System.Windows.Forms.MenuItem();
			this.MM2_FileOpenRecent = new System.Windows.Forms.MenuItem();
			this.separator14 = new System.Windows.Forms.MenuItem();
			this.MM2_FileSave = new System.Windows.Forms.MenuItem();
			this.MM2_FileSaveAs = new System.Windows.Forms.MenuItem();
			this.separator7 = new System.Windows.Forms.MenuItem();
			this.MM2_FileSaveAll = new System.Windows.Forms.MenuItem();
			this.separator18 = new System.Windows.Forms.MenuItem();
			this.MM2_FileCloseDocument = new System.Windows.Forms.MenuItem();
			this.MM2_FileClose = new System.Windows.Forms.MenuItem();
			this.separator17 = new System.Windows.Forms.MenuItem();
			this.MM2_FileExit = new System.Windows.Forms.MenuItem();
			this.MM2_HELP = new System.Windows.Forms.MenuItem();
			this.MM2_HelpDocumentation = new System.Windows.Forms.MenuItem();
			this.MM2_UserGuide = new System.Windows.Forms.MenuItem();
			this.MM2_AdminGuide = new System.Windows.Forms.MenuItem();
			this.MM2_ContentGuide = new System.Windows.Forms.MenuItem();
			this.separator31 = new System.Windows.Forms.MenuItem();
			this.MM2_HelpAbout = new System.Windows.Forms.MenuItem();
			this.MM5_TabListPanel = new System.Windows.Forms.MainMenu(this.components);
			this.MM5_FILE = new System.Windows.Forms.MenuItem();
			this.MM5_FileNew = new System.Windows.Forms.MenuItem();
			this.separator36 = new System.Windows.Forms.MenuItem();
			this.MM5_FileOpen = new System.Windows.Forms.MenuItem();
			this.MM5_FileOpenRecent = new System.Windows.Forms.MenuItem();
			this.separator38 = new System.Windows.Forms.MenuItem();
			this.MM5_FileSave = new System.Windows.Forms.MenuItem();
			this.MM5_FileSaveAs = new System.Windows.Forms.MenuItem();
			this.separator41 = new System.Windows.Forms.MenuItem();
			this.MM5_FileCloseDocument = new System.Windows.Forms.MenuItem();
			this.MM5_FileClose = new System.Windows.Forms.MenuItem();
			this.separator46 = new System.Windows.Forms.MenuItem();
			this.MM5_FileExit = new System.Windows.Forms.MenuItem();
			this.MM5_HELP = new System.Windows.Forms.MenuItem();
			this.MM5_HelpDocumentation = new System.Windows.Forms.MenuItem();
			this.MM5_UserGuide = new System.Windows.Forms.MenuItem();
			this.MM5_AdminGuide = new System.Windows.Forms.MenuItem();
			this.MM5_ContentGuide = new System.Windows.Forms.MenuItem();
			this.separator53 = new System.Windows.Forms.MenuItem();
			this.MM5_HelpAbout = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();

			// statusBar1

			this.statusBar1.Location = new System.Drawing.Point(0, 491);
			this.statusBar1.Name = "statusBar1";
			this.statusBar1.Size = new System.Drawing.Size(872, 19);
			this.statusBar1.TabIndex = 9;

			// panMain

			this.panMain.AutoScroll = true;
			this.panMain.BackColor = System.Drawing.Color.White;
			this.panMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panMain.Location = new System.Drawing.Point(0, 0);
			this.panMain.Name = "panMain";
			this.panMain.Size = new System.Drawing.Size(872, 510);
			this.panMain.TabIndex = 10;

			// MM1_MainPanel

			this.MM1_MainPanel.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						  this.MM1_FILE,
																						  this.MM1_DISTRIBUTOR,
																						  this.MM1_HELP});

			// MM1_FILE

			this.MM1_FILE.Index = 0;
			this.MM1_FILE.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM1_FileToobarEditor,
																					  this.MM1_FileTabListEditor,
																					  this.separator15,
																					  this.MM1_FileOpenMenu,
																					  this.MM1_FileOpenButton,
																					  this.MM1_FileOpenTabList,
																					  this.separator5,
																					  this.MM1_FileExit});
			this.MM1_FILE.Text = "&File";


			// MM1_FileToobarEditor

			this.MM1_FileToobarEditor.Index = 0;
			this.MM1_FileToobarEditor.Text = "&Toolbar Editor";
			this.MM1_FileToobarEditor.Click += new System.EventHandler(this.MM1_FileToobarEditor_Click);






			// MM1_FileTabListEditor

			this.MM1_FileTabListEditor.Index = 1;
			this.MM1_FileTabListEditor.Text = "Tab&List Editor";
			this.MM1_FileTabListEditor.Click += new System.EventHandler(this.MM1_FileTabListEditor_Click);






			// separator15

			this.separator15.Index = 2;
			this.separator15.Text = "-";

			// MM1_FileOpenMenu

			this.MM1_FileOpenMenu.Index = 3;
			this.MM1_FileOpenMenu.Text = "Open &Menu File";
			this.MM1_FileOpenMenu.Click += new System.EventHandler(this.MM1_FileOpenMenu_Click);

			// MM1_FileOpenButton

			this.MM1_FileOpenButton.Index = 4;
			this.MM1_FileOpenButton.Text = "Open &Button File";
			this.MM1_FileOpenButton.Click += new System.EventHandler(this.MM1_FileOpenButton_Click);

			// MM1_FileOpenTabList

			this.MM1_FileOpenTabList.Index = 5;
			this.MM1_FileOpenTabList.Text = "&Open TabList File";
			this.MM1_FileOpenTabList.Click += new System.EventHandler(this.MM1_FileOpenTabList_Click);

			// separator5

			this.separator5.Index = 6;
			this.separator5.Text = "-";

			// MM1_FileExit

			this.MM1_FileExit.Index = 7;
			this.MM1_FileExit.Text = "E&xit";
			this.MM1_FileExit.Click += new System.EventHandler(this.MM_FileExit_Click);

			// MM1_DISTRIBUTOR

			this.MM1_DISTRIBUTOR.Index = 1;
			this.MM1_DISTRIBUTOR.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							 this.MM1_Distributor_Licensing,
																							 this.separator16,
																							 this.MM1_Distributor_LockFiles});
			this.MM1_DISTRIBUTOR.Text = "&Distributor";

			// MM1_Distributor_Licensing

			this.MM1_Distributor_Licensing.Index = 0;
			this.MM1_Distributor_Licensing.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																									   this.MM1_Distributor_Install,
																									   this.MM1_Distributor_Uninstall});
			this.MM1_Distributor_Licensing.Text = "&Licensing";

			// MM1_Distributor_Install

			this.MM1_Distributor_Install.Index = 0;
			this.MM1_Distributor_Install.Text = "&Install Distributor License";
			this.MM1_Distributor_Install.Click += new System.EventHandler(this.MM1_Distributor_Install_Click);

			// MM1_Distributor_Uninstall

			this.MM1_Distributor_Uninstall.Index = 1;
			this.MM1_Distributor_Uninstall.Text = "&Uninstall Distributor License";
			this.MM1_Distributor_Uninstall.Click += new System.EventHandler(this.MM1_Distributor_Uninstall_Click);

			// separator16

			this.separator16.Index = 1;
			this.separator16.Text = "-";

			// MM1_Distributor_LockFiles

			this.MM1_Distributor_LockFiles.Index = 2;
			this.MM1_Distributor_LockFiles.Text = "Lock &Files for Distribution";
			this.MM1_Distributor_LockFiles.Click += new System.EventHandler(this.MM1_Distributor_LockFiles_Click);

			// MM1_HELP

			this.MM1_HELP.Index = 2;
			this.MM1_HELP.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM1_HelpDocumentation,
																					  this.separator29,
																					  this.MM1_HelpAbout});
			this.MM1_HELP.Text = "&Help";

			// MM1_HelpDocumentation

			this.MM1_HelpDocumentation.Index = 0;
			this.MM1_HelpDocumentation.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								   this.MM1_UserGuide,
																								   this.MM1_AdminGuide,
																								   this.MM1_ContentGuide});
			this.MM1_HelpDocumentation.Text = "&Documentation";

			// MM1_UserGuide

			this.MM1_UserGuide.Index = 0;
			this.MM1_UserGuide.Text = "&User Guide";
			this.MM1_UserGuide.Click += new System.EventHandler(this.MM_UserGuide_Click);

			// MM1_AdminGuide

			this.MM1_AdminGuide.Index = 1;
			this.MM1_AdminGuide.Text = "&Admin Guide";
			this.MM1_AdminGuide.Click += new System.EventHandler(this.MM_AdminGuide_Click);

			// MM1_ContentGuide

			this.MM1_ContentGuide.Index = 2;
			this.MM1_ContentGuide.Text = "&Content Developer Guide";
			this.MM1_ContentGuide.Click += new System.EventHandler(this.MM_ContentGuide_Click);

			// separator29

			this.separator29.Index = 1;
			this.separator29.Text = "-";

			// MM1_HelpAbout

			this.MM1_HelpAbout.Index = 2;
			this.MM1_HelpAbout.Text = "&About Bradelio UI";
			this.MM1_HelpAbout.Click += new System.EventHandler(this.MM_HelpAbout_Click);

			// MM3_MenuPanel

			this.MM3_MenuPanel.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						   this.MM3_FILE,
																						   this.MM3_EDIT,
																						   this.MM3_HELP});

			// MM3_FILE

			this.MM3_FILE.Index = 0;
			this.MM3_FILE.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM3_FileNewMenu,
																					  this.MM3_FileNewButton,
																					  this.separator19,
																					  this.MM3_FileOpen,
																					  this.MM3_FileOpenRecent,
																					  this.separator10,
																					  this.MM3_FileSave,
																					  this.MM3_FileSaveAs,
																					  this.separator6,
																					  this.MM3_FileSaveAll,
																					  this.separator24,
																					  this.MM3_FileCloseDocument,
																					  this.MM3_FileClose,
																					  this.separator20,
																					  this.MM3_FileExit});
			this.MM3_FILE.Text = "&File";
			this.MM3_FILE.Popup += new System.EventHandler(this.MM_File_Popup);

			// MM3_FileNewMenu

			this.MM3_FileNewMenu.Index = 0;
			this.MM3_FileNewMenu.Text = "New &Menu";
			this.MM3_FileNewMenu.Click += new System.EventHandler(this.MM_FileNewMenu_Click);

			// MM3_FileNewButton

			this.MM3_FileNewButton.Index = 1;
			this.MM3_FileNewButton.Text = "New &Button";
			this.MM3_FileNewButton.Click += new System.EventHandler(this.MM_FileNewButton_Click);

			// separator19

			this.separator19.Index = 2;
			this.separator19.Text = "-";

			// MM3_FileOpen

			this.MM3_FileOpen.Index = 3;
			this.MM3_FileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.MM3_FileOpen.Text = "&Open";
			this.MM3_FileOpen.Click += new System.EventHandler(this.MM_FileOpen_Click);

			// MM3_FileOpenRecent

			this.MM3_FileOpenRecent.Index = 4;


			this.MM3_FileOpenRecent.Text = "Open &Recent";

			// separator10

			this.separator10.Index = 5;
			this.separator10.Text = "-";

			// MM3_FileSave

			this.MM3_FileSave.Index = 6;
			this.MM3_FileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.MM3_FileSave.Text = "&Save";
			this.MM3_FileSave.Click += new System.EventHandler(this.MM_FileSave_Click);

			// MM3_FileSaveAs

			this.MM3_FileSaveAs.Index = 7;
			this.MM3_FileSaveAs.Text = "Save &As...";
			this.MM3_FileSaveAs.Click += new System.EventHandler(this.MM_FileSaveAs_Click);

			// separator6

			this.separator6.Index = 8;
			this.separator6.Text = "-";

			// MM3_FileSaveAll

			this.MM3_FileSaveAll.Index = 9;
			this.MM3_FileSaveAll.Text = "Save All &Documents";
			this.MM3_FileSaveAll.Click += new System.EventHandler(this.MM_FileSaveAll_Click);

			// separator24

			this.separator24.Index = 10;
			this.separator24.Text = "-";

			// MM3_FileCloseDocument

			this.MM3_FileCloseDocument.Index = 11;
			this.MM3_FileCloseDocument.Text = "&Close Current Document";
			this.MM3_FileCloseDocument.Click += new System.EventHandler(this.MM_FileCloseDocument_Click);

			// MM3_FileClose

			this.MM3_FileClose.Index = 12;
			this.MM3_FileClose.Text = "Close &Toolbar Editor";
			this.MM3_FileClose.Click += new System.EventHandler(this.MM_FileClose_Click);

			// separator20

			this.separator20.Index = 13;
			this.separator20.Text = "-";

			// MM3_FileExit

			this.MM3_FileExit.Index = 14;
			this.MM3_FileExit.Text = "E&xit";
			this.MM3_FileExit.Click += new System.EventHandler(this.MM_FileExit_Click);

			// MM3_EDIT

			this.MM3_EDIT.Index = 1;
			this.MM3_EDIT.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM3_EditNewSubMenu,
																					  this.MM3_EditNewCommand,
																					  this.MM3_EditNewSeparator,
																					  this.separator21,
																					  this.MM3_EditCut,
																					  this.MM3_EditCopy,
																					  this.MM3_EditPasteBefore,
																					  this.MM3_EditPasteAfter,
																					  this.separator9,
																					  this.MM3_EditDelete,
																					  this.separator3,
																					  this.MM3_ShowExampleMenu});
			this.MM3_EDIT.Text = "&Edit";
			this.MM3_EDIT.Popup += new System.EventHandler(this.MN3_EDIT_Popup);

			// MM3_EditNewSubMenu

			this.MM3_EditNewSubMenu.Index = 0;
			this.MM3_EditNewSubMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								this.MM3_InsertNewSubMenuBefore,
																								this.MM3_InsertNewSubMenuAfter,
																								this.separator8,
																								this.MM3_AppendNewSubMenuChild,
																								this.MM3_PrependNewSubMenuChild});
			this.MM3_EditNewSubMenu.Text = "New Sub&Menu";

			// MM3_InsertNewSubMenuBefore

			this.MM3_InsertNewSubMenuBefore.Index = 0;
			this.MM3_InsertNewSubMenuBefore.Text = "Insert &Before";
			this.MM3_InsertNewSubMenuBefore.Click += new System.EventHandler(this.MM3_InsertNewSubMenuBefore_Click);

			// MM3_InsertNewSubMenuAfter

			this.MM3_InsertNewSubMenuAfter.Index = 1;
			this.MM3_InsertNewSubMenuAfter.Text = "&Insert After";
			this.MM3_InsertNewSubMenuAfter.Click += new System.EventHandler(this.MM3_InsertNewSubMenuAfter_Click);

			// separator8

			this.separator8.Index = 2;
			this.separator8.Text = "-";

			// MM3_AppendNewSubMenuChild

			this.MM3_AppendNewSubMenuChild.Index = 3;
			this.MM3_AppendNewSubMenuChild.Text = "&Append Child";
			this.MM3_AppendNewSubMenuChild.Click += new System.EventHandler(this.MM3_AppendNewSubMenuChild_Click);

			// MM3_PrependNewSubMenuChild

			this.MM3_PrependNewSubMenuChild.Index = 4;
			this.MM3_PrependNewSubMenuChild.Text = "&Prepend Child";
			this.MM3_PrependNewSubMenuChild.Click += new System.EventHandler(this.MM3_PrependNewSubMenuChild_Click);


			// MM3_EditNewCommand

			this.MM3_EditNewCommand.Index = 1;
			this.MM3_EditNewCommand.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								this.MM3_InsertNewCommandBefore,
																								this.MM3_InsertNewCommandAfter,
																								this.separator1,
																								this.MM3_AppendNewCommandChild,
																								this.MM3_PrependNewCommandChild});
			this.MM3_EditNewCommand.Text = "&New Command";

			// MM3_InsertNewCommandBefore

			this.MM3_InsertNewCommandBefore.Index = 0;
			this.MM3_InsertNewCommandBefore.Text = "Insert &Before";
			this.MM3_InsertNewCommandBefore.Click += new System.EventHandler(this.MM3_InsertNewCommandBefore_Click);

			// MM3_InsertNewCommandAfter

			this.MM3_InsertNewCommandAfter.Index = 1;
			this.MM3_InsertNewCommandAfter.Text = "&Insert After";
			this.MM3_InsertNewCommandAfter.Click += new System.EventHandler(this.MM3_InsertNewCommandAfter_Click);

			// separator1

			this.separator1.Index = 2;
			this.separator1.Text = "-";

			// MM3_AppendNewCommandChild

			this.MM3_AppendNewCommandChild.Index = 3;
			this.MM3_AppendNewCommandChild.Text = "&Append Child";
			this.MM3_AppendNewCommandChild.Click += new System.EventHandler(this.MM3_AppendNewCommandChild_Click);

			// MM3_PrependNewCommandChild

			this.MM3_PrependNewCommandChild.Index = 4;
			this.MM3_PrependNewCommandChild.Text = "&Prepend Child";
			this.MM3_PrependNewCommandChild.Click += new System.EventHandler(this.MM3_PrependNewCommandChild_Click);




			// MM3_EditNewSeparator

			this.MM3_EditNewSeparator.Index = 2;
			this.MM3_EditNewSeparator.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								  this.MM3_InsertNewSeparatorBefore,
																								  this.MM3_InsertNewSeparatorAfter,
																								  this.separator4,
																								  this.MM3_AppendNewSeparatorChild,
																								  this.MM3_PrependNewSeparatorChild});
			this.MM3_EditNewSeparator.Text = "New &Separator";

			// MM3_InsertNewSeparatorBefore

			this.MM3_InsertNewSeparatorBefore.Index = 0;
			this.MM3_InsertNewSeparatorBefore.Text = "Insert &Before";
			this.MM3_InsertNewSeparatorBefore.Click += new System.EventHandler(this.MM3_InsertNewSeparatorBefore_Click);

			// MM3_InsertNewSeparatorAfter

			this.MM3_InsertNewSeparatorAfter.Index = 1;
			this.MM3_InsertNewSeparatorAfter.Text = "&Insert After";
			this.MM3_InsertNewSeparatorAfter.Click += new System.EventHandler(this.MM3_InsertNewSeparatorAfter_Click);

			// separator4

			this.separator4.Index = 2;
			this.separator4.Text = "-";

			// MM3_AppendNewSeparatorChild

			this.MM3_AppendNewSeparatorChild.Index = 3;
			this.MM3_AppendNewSeparatorChild.Text = "&Append Child";
			this.MM3_AppendNewSeparatorChild.Click += new System.EventHandler(this.MM3_AppendNewSeparatorChild_Click);

			// MM3_PrependNewSeparatorChild

			this.MM3_PrependNewSeparatorChild.Index = 4;
			this.MM3_PrependNewSeparatorChild.Text = "&Prepend Child";
			this.MM3_PrependNewSeparatorChild.Click += new System.EventHandler(this.MM3_PrependNewSeparatorChild_Click);

			// separator21

			this.separator21.Index = 3;
			this.separator21.Text = "-";

			// MM3_EditCut

			this.MM3_EditCut.Index = 4;
			this.MM3_EditCut.Text = "Cu&t";
			this.MM3_EditCut.Click += new System.EventHandler(this.MM3_EditCut_Click);


			// MM3_EditCopy

			this.MM3_EditCopy.Index = 5;
			this.MM3_EditCopy.Text = "&Copy";
			this.MM3_EditCopy.Click += new System.EventHandler(this.MM3_EditCopy_Click);

			// MM3_EditPasteBefore

			this.MM3_EditPasteBefore.Index = 6;
			this.MM3_EditPasteBefore.Text = "Paste &Before";
			this.MM3_EditPasteBefore.Click += new System.EventHandler(this.MM3_EditPasteBefore_Click);

			// MM3_EditPasteAfter

			this.MM3_EditPasteAfter.Index = 7;
			this.MM3_EditPasteAfter.Text = "&Paste After";
			this.MM3_EditPasteAfter.Click += new System.EventHandler(this.MM3_EditPasteAfter_Click);


			// separator9

			this.separator9.Index = 8;
			this.separator9.Text = "-";

			// MM3_EditDelete

			this.MM3_EditDelete.Index = 9;
			this.MM3_EditDelete.Text = "&Delete";
			this.MM3_EditDelete.Click += new System.EventHandler(this.MM3_EditDelete_Click);

			// separator3

			this.separator3.Index = 10;
			this.separator3.Text = "-";

			// MM3_ShowExampleMenu

			this.MM3_ShowExampleMenu.Index = 11;
			this.MM3_ShowExampleMenu.Text = "Show &Example Menu";
			this.MM3_ShowExampleMenu.Click += new System.EventHandler(this.MM3_ShowExampleMenu_Click);

			// MM3_HELP

			this.MM3_HELP.Index = 2;
			this.MM3_HELP.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM3_HelpDocumentation,
																					  this.separator33,
																					  this.MM3_HelpAbout});
			this.MM3_HELP.Text = "&Help";

			// MM3_HelpDocumentation

			this.MM3_HelpDocumentation.Index = 0;
			this.MM3_HelpDocumentation.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								   this.MM3_UserGuide,
																								   this.MM3_AdminGuide,
																								   this.MM3_ContentGuide});
			this.MM3_HelpDocumentation.Text = "&Documentation";

			// MM3_UserGuide

			this.MM3_UserGuide.Index = 0;
			this.MM3_UserGuide.Text = "&User Guide";
			this.MM3_UserGuide.Click += new System.EventHandler(this.MM_UserGuide_Click);

			// MM3_AdminGuide

			this.MM3_AdminGuide.Index = 1;
			this.MM3_AdminGuide.Text = "&Admin Guide";
			this.MM3_AdminGuide.Click += new System.EventHandler(this.MM_AdminGuide_Click);

			// MM3_ContentGuide

			this.MM3_ContentGuide.Index = 2;
			this.MM3_ContentGuide.Text = "&Content Developer Guide";
			this.MM3_ContentGuide.Click += new System.EventHandler(this.MM_ContentGuide_Click);

			// separator33

			this.separator33.Index = 1;
			this.separator33.Text = "-";

			// MM3_HelpAbout

			this.MM3_HelpAbout.Index = 2;
			this.MM3_HelpAbout.Text = "&About Bradelio UI...";
			this.MM3_HelpAbout.Click += new System.EventHandler(this.MM_HelpAbout_Click);






			// folderBrowserDialog1

			this.folderBrowserDialog1.ShowNewFolderButton = false;

			// MM4_ButtonPanel

			this.MM4_ButtonPanel.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							 this.MM4_FILE,
																							 this.MM4_HELP});


			// MM4_FILE

			this.MM4_FILE.Index = 0;
			this.MM4_FILE.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM4_FileNewMenu,
																					  this.MM4_FileNewButton,
																					  this.separator22,
																					  this.MM4_FileOpen,
																					  this.MM4_FileOpenRecent,
																					  this.separator12,
																					  this.MM4_FileSave,
																					  this.MM4_FileSaveAs,
																					  this.separator23,
																					  this.MM4_FileSaveAll,
																					  this.separator11,
																					  this.MM4_FileCloseDocument,
																					  this.MM4_FileClose,
																					  this.separator27,
																					  this.MM4_FileExit});
			this.MM4_FILE.Text = "&File";
			this.MM4_FILE.Popup += new System.EventHandler(this.MM_File_Popup);

			// MM4_FileNewMenu

			this.MM4_FileNewMenu.Index = 0;
			this.MM4_FileNewMenu.Text = "New &Menu";
			this.MM4_FileNewMenu.Click += new System.EventHandler(this.MM_FileNewMenu_Click);

			// MM4_FileNewButton

			this.MM4_FileNewButton.Index = 1;
			this.MM4_FileNewButton.Text = "New &Button";
			this.MM4_FileNewButton.Click += new System.EventHandler(this.MM_FileNewButton_Click);

			// separator22

			this.separator22.Index = 2;
			this.separator22.Text = "-";

			// MM4_FileOpen

			this.MM4_FileOpen.Index = 3;
			this.MM4_FileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.MM4_FileOpen.Text = "&Open";
			this.MM4_FileOpen.Click += new System.EventHandler(this.MM_FileOpen_Click);

			// MM4_FileOpenRecent

			this.MM4_FileOpenRecent.Index = 4;


			this.MM4_FileOpenRecent.Text = "Open &Recent";




			// separator12

			this.separator12.Index = 5;
			this.separator12.Text = "-";

			// MM4_FileSave

			this.MM4_FileSave.Index = 6;
			this.MM4_FileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.MM4_FileSave.Text = "&Save";
			this.MM4_FileSave.Click += new System.EventHandler(this.MM_FileSave_Click);

			// MM4_FileSaveAs

			this.MM4_FileSaveAs.Index = 7;
			this.MM4_FileSaveAs.Text = "Save &As...";
			this.MM4_FileSaveAs.Click += new System.EventHandler(this.MM_FileSaveAs_Click);

			// separator23

			this.separator23.Index = 8;
			this.separator23.Text = "-";

			// MM4_FileSaveAll

			this.MM4_FileSaveAll.Index = 9;
			this.MM4_FileSaveAll.Text = "Save All &Documents";
			this.MM4_FileSaveAll.Click += new System.EventHandler(this.MM_FileSaveAll_Click);

			// separator11

			this.separator11.Index = 10;
			this.separator11.Text = "-";

			// MM4_FileCloseDocument

			this.MM4_FileCloseDocument.Index = 11;
			this.MM4_FileCloseDocument.Text = "&Close Current Document";
			this.MM4_FileCloseDocument.Click += new System.EventHandler(this.MM_FileCloseDocument_Click);

			// MM4_FileClose

			this.MM4_FileClose.Index = 12;
			this.MM4_FileClose.Text = "Close &Toolbar Editor";
			this.MM4_FileClose.Click += new System.EventHandler(this.MM_FileClose_Click);

			// separator27

			this.separator27.Index = 13;
			this.separator27.Text = "-";

			// MM4_FileExit

			this.MM4_FileExit.Index = 14;
			this.MM4_FileExit.Text = "E&xit";
			this.MM4_FileExit.Click += new System.EventHandler(this.MM_FileExit_Click);

			// MM4_HELP

			this.MM4_HELP.Index = 1;
			this.MM4_HELP.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM4_HelpDocumentation,
																					  this.separator35,
																					  this.MM4_HelpAbout});
			this.MM4_HELP.Text = "&Help";

			// MM4_HelpDocumentation

			this.MM4_HelpDocumentation.Index = 0;
			this.MM4_HelpDocumentation.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								   this.MM4_UserGuide,
																								   this.MM4_AdminGuide,
																								   this.MM4_ContentGuide});
			this.MM4_HelpDocumentation.Text = "&Documentation";

			// MM4_UserGuide

			this.MM4_UserGuide.Index = 0;
			this.MM4_UserGuide.Text = "&User Guide";
			this.MM4_UserGuide.Click += new System.EventHandler(this.MM_UserGuide_Click);

			// MM4_AdminGuide

			this.MM4_AdminGuide.Index = 1;
			this.MM4_AdminGuide.Text = "&Admin Guide";
			this.MM4_AdminGuide.Click += new System.EventHandler(this.MM_AdminGuide_Click);

			// MM4_ContentGuide

			this.MM4_ContentGuide.Index = 2;
			this.MM4_ContentGuide.Text = "&Content Developer Guide";
			this.MM4_ContentGuide.Click += new System.EventHandler(this.MM_ContentGuide_Click);

			// separator35

			this.separator35.Index = 1;
			this.separator35.Text = "-";

			// MM4_HelpAbout

			this.MM4_HelpAbout.Index = 2;
			this.MM4_HelpAbout.Text = "&About Bradelio UI";
			this.MM4_HelpAbout.Click += new System.EventHandler(this.MM_HelpAbout_Click);

			// MM2_ToolbarPanel

			this.MM2_ToolbarPanel.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							  this.MM2_File,
																							  this.MM2_HELP});

			// MM2_File

			this.MM2_File.Index = 0;
			this.MM2_File.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.MM2_FileNewMenu,
																					 this.MM2_FileNewButton,
																					 this.separator2,
																					 this.MM2_FileOpen,
																					 this.MM2_FileOpenRecent,
																					 this.separator14,
																					 this.MM2_FileSave,
																					 this.MM2_FileSaveAs,
																					 this.separator7,
																					 this.MM2_FileSaveAll,
																					 this.separator18,
																					 this.MM2_FileCloseDocument,
																					 this.MM2_FileClose,
																					 this.separator17,
																					 this.MM2_FileExit});
			this.MM2_File.Text = "&File";
			this.MM2_File.Popup += new System.EventHandler(this.MM_File_Popup);

			// MM2_FileNewMenu

			this.MM2_FileNewMenu.Index = 0;
			this.MM2_FileNewMenu.Text = "New &Menu";
			this.MM2_FileNewMenu.Click += new System.EventHandler(this.MM_FileNewMenu_Click);

			// MM2_FileNewButton

			this.MM2_FileNewButton.Index = 1;
			this.MM2_FileNewButton.Text = "New &Button";
			this.MM2_FileNewButton.Click += new System.EventHandler(this.MM_FileNewButton_Click);

			// separator2

			this.separator2.Index = 2;
			this.separator2.Text = "-";

			// MM2_FileOpen

			this.MM2_FileOpen.Index = 3;
			this.MM2_FileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.MM2_FileOpen.Text = "&Open";
			this.MM2_FileOpen.Click += new System.EventHandler(this.MM_FileOpen_Click);


			// MM2_FileOpenRecent

			this.MM2_FileOpenRecent.Index = 4;


			this.MM2_FileOpenRecent.Text = "Open &Recent";


			// separator14

			this.separator14.Index = 5;
			this.separator14.Text = "-";

			// MM2_FileSave

			this.MM2_FileSave.Index = 6;
			this.MM2_FileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.MM2_FileSave.Text = "&Save";
			this.MM2_FileSave.Click += new System.EventHandler(this.MM_FileSave_Click);

			// MM2_FileSaveAs

			this.MM2_FileSaveAs.Index = 7;
			this.MM2_FileSaveAs.Text = "Save &As...";
			this.MM2_FileSaveAs.Click += new System.EventHandler(this.MM_FileSaveAs_Click);

			// separator7

			this.separator7.Index = 8;
			this.separator7.Text = "-";

			// MM2_FileSaveAll

			this.MM2_FileSaveAll.Index = 9;
			this.MM2_FileSaveAll.Text = "Save All &Documents";
			this.MM2_FileSaveAll.Click += new System.EventHandler(this.MM_FileSaveAll_Click);

			// separator18

			this.separator18.Index = 10;
			this.separator18.Text = "-";

			// MM2_FileCloseDocument

			this.MM2_FileCloseDocument.Index = 11;
			this.MM2_FileCloseDocument.Text = "&Close Current Document";
			this.MM2_FileCloseDocument.Click += new System.EventHandler(this.MM_FileCloseDocument_Click);

			// MM2_FileClose

			this.MM2_FileClose.Index = 12;
			this.MM2_FileClose.Text = "Close &Toolbar Editor";
			this.MM2_FileClose.Click += new System.EventHandler(this.MM_FileClose_Click);

			// separator17

			this.separator17.Index = 13;
			this.separator17.Text = "-";

			// MM2_FileExit

			this.MM2_FileExit.Index = 14;
			this.MM2_FileExit.Text = "E&xit";
			this.MM2_FileExit.Click += new System.EventHandler(this.MM_FileExit_Click);

			// MM2_HELP

			this.MM2_HELP.Index = 1;
			this.MM2_HELP.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM2_HelpDocumentation,
																					  this.separator31,
																					  this.MM2_HelpAbout});
			this.MM2_HELP.Text = "&Help";

			// MM2_HelpDocumentation

			this.MM2_HelpDocumentation.Index = 0;
			this.MM2_HelpDocumentation.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								   this.MM2_UserGuide,
																								   this.MM2_AdminGuide,
																								   this.MM2_ContentGuide});
			this.MM2_HelpDocumentation.Text = "&Documentation";

			// MM2_UserGuide

			this.MM2_UserGuide.Index = 0;
			this.MM2_UserGuide.Text = "&User Guide";
			this.MM2_UserGuide.Click += new System.EventHandler(this.MM_UserGuide_Click);

			// MM2_AdminGuide

			this.MM2_AdminGuide.Index = 1;
			this.MM2_AdminGuide.Text = "&Admin Guide";
			this.MM2_AdminGuide.Click += new System.EventHandler(this.MM_AdminGuide_Click);

			// MM2_ContentGuide

			this.MM2_ContentGuide.Index = 2;
			this.MM2_ContentGuide.Text = "&Content Developer Guide";
			this.MM2_ContentGuide.Click += new System.EventHandler(this.MM_ContentGuide_Click);

			// separator31

			this.separator31.Index = 1;
			this.separator31.Text = "-";

			// MM2_HelpAbout

			this.MM2_HelpAbout.Index = 2;
			this.MM2_HelpAbout.Text = "&About Bradelio UI";
			this.MM2_HelpAbout.Click += new System.EventHandler(this.MM_HelpAbout_Click);

			// MM5_TabListPanel

			this.MM5_TabListPanel.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							  this.MM5_FILE,
																							  this.MM5_HELP});

			// MM5_FILE

			this.MM5_FILE.Index = 0;
			this.MM5_FILE.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM5_FileNew,
																					  this.separator36,
																					  this.MM5_FileOpen,
																					  this.MM5_FileOpenRecent,
																					  this.separator38,
																					  this.MM5_FileSave,
																					  this.MM5_FileSaveAs,
																					  this.separator41,
																					  this.MM5_FileCloseDocument,
																					  this.MM5_FileClose,
																					  this.separator46,
																					  this.MM5_FileExit});
			this.MM5_FILE.Text = "&File";
			this.MM5_FILE.Popup += new System.EventHandler(this.MM_File_Popup_Tablist);

			// MM5_FileNew

			this.MM5_FileNew.Index = 0;
			this.MM5_FileNew.Text = "&New";
			this.MM5_FileNew.Click += new System.EventHandler(this.MM5_FileNew_Click);

			// separator36

			this.separator36.Index = 1;
			this.separator36.Text = "-";

			// MM5_FileOpen

			this.MM5_FileOpen.Index = 2;
			this.MM5_FileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.MM5_FileOpen.Text = "&Open";
			this.MM5_FileOpen.Click += new System.EventHandler(this.MM5_FileOpen_Click);

			// MM5_FileOpenRecent

			this.MM5_FileOpenRecent.Index = 3;


			this.MM5_FileOpenRecent.Text = "Open &Recent";




			// separator38

			this.separator38.Index = 4;
			this.separator38.Text = "-";

			// MM5_FileSave

			this.MM5_FileSave.Index = 5;
			this.MM5_FileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.MM5_FileSave.Text = "&Save";
			this.MM5_FileSave.Click += new System.EventHandler(this.MM5_FileSave_Click);

			// MM5_FileSaveAs

			this.MM5_FileSaveAs.Index = 6;
			this.MM5_FileSaveAs.Text = "Save &As...";
			this.MM5_FileSaveAs.Click += new System.EventHandler(this.MM5_FileSaveAs_Click);

			// separator41

			this.separator41.Index = 7;
			this.separator41.Text = "-";

			// MM5_FileCloseDocument

			this.MM5_FileCloseDocument.Index = 8;
			this.MM5_FileCloseDocument.Text = "&Close Current Document";
			this.MM5_FileCloseDocument.Click += new System.EventHandler(this.MM5_FileCloseDocument_Click);

			// MM5_FileClose

			this.MM5_FileClose.Index = 9;
			this.MM5_FileClose.Text = "Close &TabList Editor";
			this.MM5_FileClose.Click += new System.EventHandler(this.MM5_FileClose_Click);

			// separator46

			this.separator46.Index = 10;
			this.separator46.Text = "-";

			// MM5_FileExit

			this.MM5_FileExit.Index = 11;
			this.MM5_FileExit.Text = "E&xit";
			this.MM5_FileExit.Click += new System.EventHandler(this.MM_FileExit_Click);

			// MM5_HELP

			this.MM5_HELP.Index = 1;
			this.MM5_HELP.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.MM5_HelpDocumentation,
																					  this.separator53,
																					  this.MM5_HelpAbout});
			this.MM5_HELP.Text = "&Help";

			// MM5_HelpDocumentation

			this.MM5_HelpDocumentation.Index = 0;
			this.MM5_HelpDocumentation.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								   this.MM5_UserGuide,
																								   this.MM5_AdminGuide,
																								   this.MM5_ContentGuide});
			this.MM5_HelpDocumentation.Text = "&Documentation";

			// MM5_UserGuide

			this.MM5_UserGuide.Index = 0;
			this.MM5_UserGuide.Text = "&User Guide";
			this.MM5_UserGuide.Click += new System.EventHandler(this.MM_UserGuide_Click);

			// MM5_AdminGuide

			this.MM5_AdminGuide.Index = 1;
			this.MM5_AdminGuide.Text = "&Admin Guide";
			this.MM5_AdminGuide.Click += new System.EventHandler(this.MM_AdminGuide_Click);

			// MM5_ContentGuide

			this.MM5_ContentGuide.Index = 2;
			this.MM5_ContentGuide.Text = "&Content Developer Guide";
			this.MM5_ContentGuide.Click += new System.EventHandler(this.MM_ContentGuide_Click);

			// separator53

			this.separator53.Index = 1;
			this.separator53.Text = "-";

			// MM5_HelpAbout

			this.MM5_HelpAbout.Index = 2;
			this.MM5_HelpAbout.Text = "&About Bradelio UI";
			this.MM5_HelpAbout.Click += new System.EventHandler(this.MM_HelpAbout_Click);

			// EditorForm

			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(872, 510);
			this.Controls.Add(this.statusBar1);
			this.Controls.Add(this.panMain);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Location = new System.Drawing.Point(150, 60);
			this.Menu = this.MM5_TabListPanel;
			this.MinimumSize = new System.Drawing.Size(660, 430);
			this.Name = "EditorForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Bradelio UI Editor";
			this.Load += new System.EventHandler(this.CustomizeForm_Load);
			this.Closed += new System.EventHandler(this.CustomizeForm_Closed);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CustomizeForm_FormClosing);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Sets the form menu from a panel editor name. Any name other than the three listed leaves
		/// the current menu unchanged.
		/// </summary>
		internal void SetMainMenu(string panel_name)
		{
			if(panel_name == "ToolbarEditor")
			{
				Menu = MM2_ToolbarPanel;
			}
			else if(panel_name == "MenuEditor") 
			{
				Menu = MM3_MenuPanel;
			}
			else if(panel_name == "ButtonEditor") 
			{
				Menu = MM4_ButtonPanel;
			}
		}

		/// <summary>
		/// Clears the container and nulls the field only when the recorded name and the matching
		/// field agree. It then always resets the name, puts back the main menu and refreshes
		/// enable states, even if no panel was open.
		/// </summary>
		internal void CloseCurrentPanel()
		{
			

			if(CurrentPanelName == "MainPanel" && MainPanel != null)
			{
				// Controls.Clear removes the panel from the container; the reference is dropped on
				// the next line.
				panMain.Controls.Clear();
				MainPanel = null;
			}

			if(CurrentPanelName == "ToolbarPanel" && ToolbarPanel != null)
			{
				panMain.Controls.Clear();
				ToolbarPanel = null;
			}

			if(CurrentPanelName == "TabListPanel" && TabListPanel != null)
			{
				panMain.Controls.Clear();
				TabListPanel = null;
			}

			// The name is reset before LoadInterface runs, so licensing rules are not applied
			// during this refresh and every distributor item ends up disabled.
			CurrentPanelName = "";
			Menu = MM1_MainPanel;

			// This also calls MainPanel.LoadInterface when MainPanel survived, which can happen
			// only if CurrentPanelName did not name it.
			LoadInterface();

			
		}


		/// <summary>
		/// Re-requesting the current panel returns at once, so the open panel and its documents are
		/// kept. Any other name closes the current panel first. An unknown name leaves the form
		/// with no panel and the main menu.
		/// </summary>
		internal void LoadPanel(string panel_name)
		{
			if(panel_name == CurrentPanelName)
				return;

			// Must run before a new panel is built, so the old panel is cleared out of panMain and
			// its field nulled first.
			CloseCurrentPanel();

			if(panel_name == "MainPanel")
			{
				// Only the main panel branch calls LoadInterface again. It has to run after
				// CurrentPanelName is set, so the distributor rules in LoadInterface apply.
				MainPanel = new MainPanel(App);
				this.panMain.Controls.Add(MainPanel);
				MainPanel.Dock = DockStyle.Fill;
				CurrentPanelName = panel_name;
				Menu = MM1_MainPanel;

				MainPanel.Focus();

				LoadInterface();
			}
			else if(panel_name == "ToolbarPanel")
			{
				this.Text = "Toolbar Editor";
				ToolbarPanel = new ToolbarPanel(App);
				this.panMain.Controls.Add(ToolbarPanel);
				ToolbarPanel.Dock = DockStyle.Fill;
				CurrentPanelName = panel_name;
				Menu = MM2_ToolbarPanel;
				// Loads an empty toolbar name right after creation, so the panel starts with
				// content before it takes focus.
				ToolbarPanel.LoadToolbar("");

				ToolbarPanel.Focus();
			}
			else if(panel_name == "TabListPanel")
			{
				this.Text = "TabList Editor";
				TabListPanel = new TabListEditorPanel(App);
				this.panMain.Controls.Add(TabListPanel);
				TabListPanel.Dock = DockStyle.Fill;
				CurrentPanelName = panel_name;
				Menu = MM5_TabListPanel;

				TabListPanel.Focus();
			}
		}

		/// <summary>
		/// Runs only once the close has really happened. When started from a DLL, the FormClosing
		/// handler cancels the close, so this event never fires there.
		/// </summary>
		private void CustomizeForm_Closed(object sender, EventArgs e)
		{
			App.ExitApplication();
		}

		private void ExitApplication()
		{
			this.Close();
		}

		/// <summary>
		/// Each call starts from a fixed baseline: file items on, distributor items off. It then
		/// applies the licensing state, so calling it repeatedly gives the same result.
		/// </summary>
		internal void LoadInterface()
		{
			// File Menu
			MM1_FileToobarEditor.Enabled = true;
			MM1_FileOpenMenu.Enabled = true;
			MM1_FileOpenButton.Enabled = true;
			MM1_FileTabListEditor.Enabled = true;
			MM1_FileOpenTabList.Enabled = true;

			// Distributor Menus
			MM1_Distributor_Install.Enabled = false;
			MM1_Distributor_Uninstall.Enabled = false;
			MM1_Distributor_LockFiles.Enabled = false;

			// Licensing affects items and title only while the main panel is shown.
			// Non-distributed builds keep every file item enabled and every distributor item
			// disabled.
			if(CurrentPanelName == "MainPanel" && App.Licensing.DistributedVersion == true)
			{
				// Locking Controls
				if(App.Licensing.DistributedVersionUnlocked == true)
				{
					// Unlocked: the license can be removed and content folders locked, and file
					// editing stays available.
					this.Text = "Bradelio UI Editor (Distributor Version/Unlocked)";
					MM1_Distributor_Uninstall.Enabled = true;
					MM1_Distributor_LockFiles.Enabled = true;
				}
				else
				{
					// Locked: only installing a license is offered, and all ways into the editors
					// are disabled. The click handlers repeat this check in case they are invoked
					// anyway.
					this.Text = "Bradelio UI Editor (Distributed Version/Locked)";
					MM1_Distributor_Install.Enabled = true;

					// Disable All File Editing
					MM1_FileToobarEditor.Enabled = false;
					MM1_FileOpenMenu.Enabled = false;
					MM1_FileOpenButton.Enabled = false;
					MM1_FileTabListEditor.Enabled = false;
					MM1_FileOpenTabList.Enabled = false;
				}
			}

			// Refreshes the main panel's own controls after the menu state changes.
			if(MainPanel != null)
			{
				MainPanel.LoadInterface();
			}
		}

		/// <summary>
		/// Loading the main panel already refreshes the interface. The second call repeats it once
		/// the form is fully loaded.
		/// </summary>
		private void CustomizeForm_Load(object sender, System.EventArgs e)
		{
			this.LoadPanel("MainPanel");
			this.LoadInterface();
		}

		/// <summary>
		/// The unsaved-changes prompt covers only the toolbar panel. Cancel stops the close before
		/// settings are saved, Yes saves all toolbar documents, and No discards them. The tab
		/// list's current document is then closed whatever was chosen.
		/// </summary>
		private void CustomizeForm_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{

			// Check For Unsaved Changes
			if(App.Editor.ToolbarPanel != null && App.Editor.ToolbarPanel.AnyUnsavedChanges() == true)
			{
				DialogResult ok = MessageBox.Show(
					"Save changes to all documents?",
					"Save Changes?",
					MessageBoxButtons.YesNoCancel,
					MessageBoxIcon.Question);

				if(ok == DialogResult.Cancel)
				{
					e.Cancel = true;
					return;
				}
				else if(ok == DialogResult.Yes)
				{
					App.Editor.ToolbarPanel.SaveAllDocuments();
				}
			}

			if(TabListPanel != null)
				TabListPanel.CloseCurrentDocument();

			// Settings are saved on every close that gets past the prompt, including the
			// hide-instead-of-close path below.
			UserSettings.Save();

			// When hosted from a DLL the form survives: it returns to the main panel, messages the
			// host, hides, and cancels the close, so the Closed handler and App.ExitApplication do
			// not run.
			if(App.StartedFromDLL == true)
			{
				this.LoadPanel("MainPanel");

				App.SendMessage("MicroStationFocus");

				Hide();
				e.Cancel = true;

			}
		}


		/// <summary>
		/// Opens a help file by starting a process on its path. A blank or missing path returns
		/// silently with no message. Only an exception from trimming or starting the process is
		/// shown to the user.
		/// </summary>
		private void LaunchHelp(string filepath)
		{ 
            string path;

			try
			{
                // A null path throws here and is reported through the catch as a message box.
                path = filepath.Trim();
                if (path == "")
                    return;
                if (!System.IO.File.Exists(path))
                    return;

                System.Diagnostics.Process proc = new System.Diagnostics.Process
                {
                    EnableRaisingEvents = false
                };
                proc.StartInfo.FileName = path;
                proc.Start();
            }
			catch(Exception ex)
			{
				MessageBox.Show(ex.Message);
			}

		}

		/// <summary>
		/// The menu item's text is the file path, because MM_File_Popup_Tablist builds each item
		/// from a recent-file string.
		/// </summary>
		private void Recent_File_Click_Tablist(object sender, EventArgs e)
		{
			MenuItem item = (MenuItem)sender;
			TabListPanel.OpenDocument(item.Text);
		}

		/// <summary>
		/// Same scheme as the tab list version, but for toolbar documents. It assumes the toolbar
		/// panel is open, which holds because only its menus carry these items.
		/// </summary>
		private void Recent_File_Click(object sender, EventArgs e)
		{
			MenuItem item = (MenuItem)sender;
			ToolbarPanel.OpenDocument(item.Text);
		}

		// ************ File *************

		private void MM1_FileToobarEditor_Click(object sender, System.EventArgs e)
		{
			// Repeats the locked-distribution rule from LoadInterface, so the handler does nothing
			// even if the item is triggered while locked.
			if(App.Licensing.DistributedVersion == true && App.Licensing.DistributedVersionUnlocked == false) return;

			App.Editor.LoadPanel("ToolbarPanel");
		}

		private void MM1_FileTabListEditor_Click(object sender, System.EventArgs e)
		{
			if(App.Licensing.DistributedVersion == true && App.Licensing.DistributedVersionUnlocked == false) return;

			App.Editor.LoadPanel("TabListPanel");
		}

		private void MM1_FileOpenMenu_Click(object sender, System.EventArgs e)
		{
			if(App.Licensing.DistributedVersion == true && App.Licensing.DistributedVersionUnlocked == false) return;

			// LoadPanel switches only if the toolbar panel is not already open; either way, the
			// open dialog then runs in that panel.
			App.Editor.LoadPanel("ToolbarPanel");
			if(App.Editor.ToolbarPanel != null) App.Editor.ToolbarPanel.OpenDocument();
		}

		private void MM1_FileOpenButton_Click(object sender, System.EventArgs e)
		{
			if(App.Licensing.DistributedVersion == true && App.Licensing.DistributedVersionUnlocked == false) return;

			// The button-file entry takes the same path as the menu-file entry, opening through
			// the toolbar panel's generic OpenDocument.
			App.Editor.LoadPanel("ToolbarPanel");
			if(App.Editor.ToolbarPanel != null) App.Editor.ToolbarPanel.OpenDocument();
		}

		private void MM1_FileOpenTabList_Click(object sender, System.EventArgs e)
		{
			if(App.Licensing.DistributedVersion == true && App.Licensing.DistributedVersionUnlocked == false) return;

			// Like the toolbar openers, it switches to the tab list panel if needed and then asks
			// it to open a document.
			App.Editor.LoadPanel("TabListPanel");
			if(App.Editor.TabListPanel != null) App.Editor.TabListPanel.OpenDocument();
		}


		// ************* Distributor Menus *************
		private void MM1_Distributor_Install_Click(object sender, System.EventArgs e)
		{
			// Only meaningful for distributed builds; otherwise the handler returns before showing
			// the dialog.
			if(App.Licensing.DistributedVersion == false) return;

			EnterLicenseCode licensecode_form = new EnterLicenseCode();
			licensecode_form.ShowDialog(this);

			// Closing the dialog without OK leaves everything unchanged.
			if(licensecode_form.SelectedOk == true)
			{
				LicenseValidator validator = new LicenseValidator();
				// The typed code must match App.Licensing.LicenseCode exactly. On a match, the
				// license signature, not the typed code, is what gets stored in the registry.
				if(licensecode_form.LicenseCode == App.Licensing.LicenseCode)
				{
					try
					{
						Microsoft.Win32.RegistryKey key;
						// CreateSubKey opens the key, or creates it if absent, under LocalMachine.
						// Writing there usually needs elevated rights, so a failure lands in the
						// catch and the unlocked flag stays false.
						key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\\Dralelin\\Bradelio\\UI");
						key.SetValue("Licensing" , App.Licensing.LicenseSignature , Microsoft.Win32.RegistryValueKind.String);

						// The flag is set only after the registry write succeeds, then
						// LoadInterface re-applies the unlocked menu state.
						App.Licensing.DistributedVersionUnlocked = true;
						this.LoadInterface();
					}
					catch(Exception ex)
					{
						MessageBox.Show(ex.Message);
						return;
					}

				}
				else
				{
					MessageBox.Show("Invalid License Code.");
				}
			}
		}

		private void MM1_Distributor_Uninstall_Click(object sender, System.EventArgs e)
		{
			if(App.Licensing.DistributedVersion == false) return;

			Microsoft.Win32.RegistryKey key;
			key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\\Dralelin\\Bradelio\\UI");
			// Replaces the stored signature with a text marker plus the current short date, then
			// relocks the in-memory state so the menus flip back.
			key.SetValue("Licensing", "Uninstalled Distributor License " + DateTime.Now.ToShortDateString().Trim()  , Microsoft.Win32.RegistryValueKind.String);

			App.Licensing.DistributedVersionUnlocked = false;
			this.LoadInterface();
		}

		private void MM1_Distributor_LockFiles_Click(object sender, System.EventArgs e)
		{
			string description;
			description = "Select the folder containing the UI Content Files (XML and HTML files) to be locked.";
			description = description + "\n\nAll subfolders within the selected folder will be processed.";
			folderBrowserDialog1.Description = description;

			// The folder dialog opens at the application's root folder. Cancel returns without
			// locking anything.
			string folder = App.RootFolderPath;
			folderBrowserDialog1.SelectedPath = folder;
			if(folderBrowserDialog1.ShowDialog() == DialogResult.Cancel) return;

			string searchfolder = folderBrowserDialog1.SelectedPath;

			// Hands the chosen folder to the licensing object. Note that no DistributedVersion
			// check is made here; only LoadInterface's enable state limits access.
			App.Licensing.SignAndLockFolder(searchfolder);
		}

		
		// ******************** Edit ***********************
		

		private void MM3_InsertNewSubMenuBefore_Click(object sender, System.EventArgs e)
		{
			// The sixteen structural edit handlers below differ only in the ToolbarPanel method
			// they call and the position string: "InsertBefore", "InsertAfter", "AppendChild" or
			// "PrependChild".
			if(ToolbarPanel != null) ToolbarPanel.CreateNewSubMenu("InsertBefore");
		}

		private void MM3_InsertNewSubMenuAfter_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewSubMenu("InsertAfter");
		}

		private void MM3_AppendNewSubMenuChild_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewSubMenu("AppendChild");
		}

		private void MM3_PrependNewSubMenuChild_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewSubMenu("PrependChild");
		}

		private void MM3_InsertNewCommandBefore_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewMenuItem("InsertBefore");
		}

		private void MM3_InsertNewCommandAfter_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewMenuItem("InsertAfter");
		}

		private void MM3_AppendNewCommandChild_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewMenuItem("AppendChild");
		}

		private void MM3_PrependNewCommandChild_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewMenuItem("PrependChild");
		}

		private void MM3_InsertNewSeparatorBefore_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewSeparator("InsertBefore");
		}

		private void MM3_InsertNewSeparatorAfter_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewSeparator("InsertAfter");
		}

		private void MM3_AppendNewSeparatorChild_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewSeparator("AppendChild");
		}

		private void MM3_PrependNewSeparatorChild_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CreateNewSeparator("PrependChild");
		}

		/// <summary>
		/// Copy and paste are limited to the toolbar panel; paste offers only sibling positions,
		/// not child positions.
		/// </summary>
		private void MM3_EditCopy_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CopyMenuItem();
		}

		private void MM3_EditCut_Click(object sender, System.EventArgs e)
		{
			// Cut is copy followed by delete. Copying must come first, so the selected node is
			// captured before it is removed from the tree.
			if(ToolbarPanel != null) 
			{
				ToolbarPanel.CopyMenuItem();
				ToolbarPanel.DeleteSelectedTreeNode();
			}
		}

		private void MM3_EditPasteBefore_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.PasteMenuItem("InsertBefore");
		}

		private void MM3_EditPasteAfter_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.PasteMenuItem("InsertAfter");
		}

		private void MM3_EditDelete_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.DeleteSelectedTreeNode();
		}

		private void MM3_ShowExampleMenu_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.ShowExampleMenu();
		}

		/// <summary>
		/// Every edit item is disabled on each popup. ToolbarPanel.ReceivedEditMenuPopup is the
		/// only call afterwards, and the items it may need are internal fields it can reach.
		/// </summary>
		private void MN3_EDIT_Popup(object sender, System.EventArgs e)
		{
			MM3_InsertNewSubMenuBefore.Enabled = false;
			MM3_InsertNewSubMenuAfter.Enabled = false;
			MM3_AppendNewSubMenuChild.Enabled = false;
			MM3_PrependNewSubMenuChild.Enabled = false;

			MM3_InsertNewCommandBefore.Enabled = false;
			MM3_InsertNewCommandAfter.Enabled = false;
			MM3_AppendNewCommandChild.Enabled = false;
			MM3_PrependNewCommandChild.Enabled = false;

			MM3_InsertNewSeparatorBefore.Enabled = false;
			MM3_InsertNewSeparatorAfter.Enabled = false;
			MM3_AppendNewSeparatorChild.Enabled = false;
			MM3_PrependNewSeparatorChild.Enabled = false;

			MM3_EditCopy.Enabled = false;
			MM3_EditCut.Enabled = false;
			MM3_EditPasteAfter.Enabled = false;
			MM3_EditPasteBefore.Enabled = false;
			MM3_EditDelete.Enabled = false;

			MM3_ShowExampleMenu.Enabled = false;
			
			if(ToolbarPanel != null) ToolbarPanel.ReceivedEditMenuPopup();
		}

		// ******************** File *********************


		private void MM_FileNewMenu_Click(object sender, System.EventArgs e)
		{
			// The empty string is passed as the name for a new document.
			if(ToolbarPanel != null) ToolbarPanel.NewMenuDocument("");
		}

		private void MM_FileNewButton_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.NewButtonDocument("");
		}

		private void MM_FileOpen_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.OpenDocument();
		}

		private void MM_FileSave_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.SaveCurrentDocument();
		}

		private void MM_FileSaveAs_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.SaveAsCurrentDocument();
		}

		private void MM_FileSaveAll_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.SaveAllDocuments();
		}

		private void MM_FileCloseDocument_Click(object sender, System.EventArgs e)
		{
			if(ToolbarPanel != null) ToolbarPanel.CloseCurrentDocument();
		}

		/// <summary>
		/// Closes every toolbar document, then returns to the main panel. Any exception from either
		/// step is swallowed, so the user sees nothing if closing fails.
		/// </summary>
		private void MM_FileClose_Click(object sender, EventArgs e)
		{
			try
			{
				if(ToolbarPanel != null)
					ToolbarPanel.CloseAllDocuments();

				LoadPanel("MainPanel");
			}
			catch { }
		}

		/// <summary>
		/// Both branches end in Close. The FormClosing handler then decides between hiding and real
		/// exit, and the Closed handler ends the application.
		/// </summary>
		private void MM_FileExit_Click(object sender, System.EventArgs e)
		{
			if(App.StartedFromDLL == true) { this.Close(); return; }
			this.ExitApplication();
		}

		// ******************** Help *********************

		private void MM_HelpAbout_Click(object sender, System.EventArgs e)
		{
			// The same dialog serves every menu's About item, modal to this form.
			BRIVABEX.Dialogs.AboutDialog about = new BRIVABEX.Dialogs.AboutDialog(App);
			about.ShowDialog(this);
		}

		private void MM_UserGuide_Click(object sender, System.EventArgs e)
		{
			// Each guide path is built from the assembly folder. LaunchHelp ignores the click
			// silently if the file is not there.
			string filepath = App.AssemblyFolderPath + @"\Documentation\UserGuide\UserGuide.htm";
			LaunchHelp(filepath);
		}

		private void MM_AdminGuide_Click(object sender, System.EventArgs e)
		{
			string filepath = App.AssemblyFolderPath + @"\Documentation\AdminGuide\AdminGuide.htm";
			LaunchHelp(filepath);
		}

		private void MM_ContentGuide_Click(object sender, System.EventArgs e)
		{
			string filepath = App.AssemblyFolderPath + @"\Documentation\ContentGuide\ContentGuide.htm";
			LaunchHelp(filepath);
		}

		/// <summary>
		/// Shared by the toolbar, menu and button File menus. All three Open Recent lists are
		/// rebuilt together, so whichever menu is current shows the same entries.
		/// </summary>
		private void MM_File_Popup(object sender, System.EventArgs e)
		{
			ArrayList recent_files = App.Editor.UserSettings.ToolbarEditorRecentFiles;

			MM2_FileOpenRecent.MenuItems.Clear();
			MM3_FileOpenRecent.MenuItems.Clear();
			MM4_FileOpenRecent.MenuItems.Clear();

			foreach(object val in recent_files)
			{
				MenuItem recent = new MenuItem((string)val, new EventHandler(this.Recent_File_Click));

				// Insert at index 0 reverses the stored order: a list [a, b, c] shows as c, b, a.
				// Each target menu gets its own CloneMenu copy, because one MenuItem can belong to
				// only one parent menu.
				this.MM2_FileOpenRecent.MenuItems.Add(0, recent.CloneMenu());
				
				this.MM3_FileOpenRecent.MenuItems.Add(0, recent.CloneMenu());
				
				this.MM4_FileOpenRecent.MenuItems.Add(0, recent.CloneMenu());
			}
		}

		/// <summary>
		/// Tab list counterpart of MM_File_Popup, reading the separate tab list recent list and
		/// filling only MM5.
		/// </summary>
		private void MM_File_Popup_Tablist(object sender, System.EventArgs e)
		{
			ArrayList recent_files = App.Editor.UserSettings.TabListEditorRecentFiles;

			MM5_FileOpenRecent.MenuItems.Clear();

			foreach(object val in recent_files)
			{
				MenuItem recent = new MenuItem((string)val, new EventHandler(this.Recent_File_Click_Tablist));

				// Same index-0 insertion as the toolbar list, so the last stored entry appears at
				// the top.
				this.MM5_FileOpenRecent.MenuItems.Add(0, recent.CloneMenu());
			}
		}


		// ******************** TabList Menus ********************
		private void MM5_FileNew_Click(object sender, System.EventArgs e)
		{
			// These tab list handlers call TabListPanel directly, relying on MM5 being shown only
			// while that panel is loaded.
			TabListPanel.NewDocument();
		}

		private void MM5_FileOpen_Click(object sender, System.EventArgs e)
		{
			TabListPanel.OpenDocument();
		}

		private void MM5_FileSave_Click(object sender, System.EventArgs e)
		{
			TabListPanel.SaveDocument();
		}

		private void MM5_FileSaveAs_Click(object sender, System.EventArgs e)
		{
			TabListPanel.SaveAsDocument();
		}

		private void MM5_FileCloseDocument_Click(object sender, System.EventArgs e)
		{
			TabListPanel.CloseCurrentDocument();
		}

		/// <summary>
		/// Closes only the current tab list document before returning to the main panel, and
		/// swallows any exception, as MM_FileClose_Click does.
		/// </summary>
		private void MM5_FileClose_Click(object sender, EventArgs e)
		{
			try
			{
				if(TabListPanel != null)
					TabListPanel.CloseCurrentDocument();

				LoadPanel("MainPanel");
			}
			catch { }
		}


	}
}
