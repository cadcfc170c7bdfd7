/*
 * A small fixed tool window with two toolbars and a shortcut text box. It lets the user show and
 * hide a set of companion settings forms and start item commands. Each button click is routed by
 * the button's Tag string through HandleToolbarButtonClick, which either passes a command to
 * App.MainForm.ToolSettings or toggles one companion form. Paired Show and Hide methods do the
 * toggling and keep every button's Pushed state in step. The companion forms are created on Load
 * and kept below this window by MoveChildForms. A shortcut typed in the box is looked up as an
 * Item in the project document, then in the global document, and opened in the current item
 * settings form.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Security;
using System.IO;
using System.Xml;
using APP.Landscape.Forms.ToolbarChildForms;

namespace APP.Landscape.Forms
	{
	internal class MainToolbarForm : System.Windows.Forms.Form
		{
		internal Application App;
		/// <summary>
		/// When true, FormClosing lets the close go ahead after closing the child forms. When
		/// false, the close is cancelled unless App reports an empty path.
		/// </summary>
		internal bool AllowToClose = false;
		internal ProjectManagerForm ProjectManager;
		internal CurrentItemSettingsForm CurrentItemSettings;
		internal ExistingItemSettingsForm ExistingItemSettings;
		internal GenerateReportsForm GenerateReports;
		internal ItemSettingsForm ModalItemSettings;
		internal ToolSettingsForm ToolSettings;
		internal System.Drawing.Size FormAdjustment = new Size(0,0);
		/// <summary>
		/// Recorded once on Load. The minimum is 29 pixels narrower, which cuts off the active
		/// command button at the right edge; for example, a Width of 300 gives a minimum of 271.
		/// </summary>
		int ToolBarMaxWidth;
		int ToolBarMinWidth;


		private System.Windows.Forms.ImageList imageList1;
		internal System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolBarButton toolBarButton1;
		private System.Windows.Forms.ToolBarButton toolBarButton2;
		private System.Windows.Forms.ToolBarButton toolBarButton3;
		private System.Windows.Forms.ToolBarButton toolBarButton4;
		private System.Windows.Forms.ToolBarButton toolBarButton5;
		private System.Windows.Forms.ToolBarButton toolBarButton7;
		private System.Windows.Forms.ToolBarButton toolBarButton8;
		internal System.Windows.Forms.ToolBar toolBar2;
		private System.Windows.Forms.ToolBarButton toolBarButton10;
		private System.Windows.Forms.ToolBarButton toolBarButton14;
		private System.Windows.Forms.ToolBarButton toolBarBtnActiveCommand;


		private System.Windows.Forms.TextBox txtShortcut;



		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Only the app reference is stored here. The child forms stay null until the Load handler
		/// runs, so the Show and Hide methods, which use them without null checks, need Load to
		/// have happened first.
		/// </summary>
		internal MainToolbarForm(Application app)
			{
			this.App = app;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
			{
			if( disposing )
				{
				if(components != null)
					{
					components.Dispose();
					}
				}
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainToolbarForm));
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.txtShortcut = new System.Windows.Forms.TextBox();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.toolBarButton1 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton2 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton3 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton4 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton5 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton7 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton8 = new System.Windows.Forms.ToolBarButton();
			this.toolBar2 = new System.Windows.Forms.ToolBar();
			this.toolBarButton10 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton14 = new System.Windows.Forms.ToolBarButton();
			this.toolBarBtnActiveCommand = new System.Windows.Forms.ToolBarButton();
			this.SuspendLayout();
			// 
			// imageList1
			// 
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList1.Images.SetKeyName(0, "");
			this.imageList1.Images.SetKeyName(1, "");
			this.imageList1.Images.SetKeyName(2, "");
			this.imageList1.Images.SetKeyName(3, "");
			this.imageList1.Images.SetKeyName(4, "");
			this.imageList1.Images.SetKeyName(5, "");
			this.imageList1.Images.SetKeyName(6, "");
			this.imageList1.Images.SetKeyName(7, "");
			this.imageList1.Images.SetKeyName(8, "");
			this.imageList1.Images.SetKeyName(9, "");
			this.imageList1.Images.SetKeyName(10, "");
			// 
			// txtShortcut
			// 
			this.txtShortcut.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtShortcut.Location = new System.Drawing.Point(154, 5);			
			this.txtShortcut.Name = "txtShortcut";
			this.txtShortcut.Size = new System.Drawing.Size(66, 20);
			this.txtShortcut.TabIndex = 4;
			this.txtShortcut.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtShortcut_KeyUp);
			this.txtShortcut.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtShortcut_KeyPress);
			// 
			// toolBar1
			// 
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButton1,
																						this.toolBarButton2,
																						this.toolBarButton3,
																						this.toolBarButton4,
																						this.toolBarButton5,
																						this.toolBarButton7,
																						this.toolBarButton8});
			this.toolBar1.Divider = false;
			this.toolBar1.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.imageList1;
			this.toolBar1.Location = new System.Drawing.Point(3, 2);
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(153, 26);
			this.toolBar1.TabIndex = 3;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// toolBarButton1
			// 
			this.toolBarButton1.ImageIndex = 3;
			this.toolBarButton1.Name = "toolBarButton1";
			this.toolBarButton1.Tag = "PLACE_NEW_ITEM";
			this.toolBarButton1.ToolTipText = "Place New Item w/Current Settings";
			// 
			// toolBarButton2
			// 
			this.toolBarButton2.ImageIndex = 1;
			this.toolBarButton2.Name = "toolBarButton2";
			this.toolBarButton2.Tag = "EDIT_EXISTING_ITEM";
			this.toolBarButton2.ToolTipText = "View/Edit Existing Item";
			// 
			// toolBarButton3
			// 
			this.toolBarButton3.ImageIndex = 5;
			this.toolBarButton3.Name = "toolBarButton3";
			this.toolBarButton3.Tag = "MATCH_EXISTING_ITEM";
			this.toolBarButton3.ToolTipText = "Match Existing Item ";
			// 
			// toolBarButton4
			// 
			this.toolBarButton4.ImageIndex = 0;
			this.toolBarButton4.Name = "toolBarButton4";
			this.toolBarButton4.Tag = "CURRENT_ITEM_SETTINGS";
			this.toolBarButton4.ToolTipText = "View/Edit Current Item Settings";
			// 
			// toolBarButton5
			// 
			this.toolBarButton5.Name = "toolBarButton5";
			this.toolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButton7
			// 
			this.toolBarButton7.ImageIndex = 10;
			this.toolBarButton7.Name = "toolBarButton7";
			this.toolBarButton7.Tag = "PLACE_QUANTITY_LABEL";
			this.toolBarButton7.ToolTipText = "Place Quantity Label";
			// 
			// toolBarButton8
			// 
			this.toolBarButton8.ImageIndex = 4;
			this.toolBarButton8.Name = "toolBarButton8";
			this.toolBarButton8.Tag = "GENERATE_REPORTS";
			this.toolBarButton8.ToolTipText = "Generate Reports";
			// 
			// toolBar2
			// 
			this.toolBar2.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButton10,
																						this.toolBarButton14,
																						this.toolBarBtnActiveCommand});
			this.toolBar2.Divider = false;
			this.toolBar2.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar2.DropDownArrows = true;
			this.toolBar2.ImageList = this.imageList1;
			this.toolBar2.Location = new System.Drawing.Point(224, 2);
			this.toolBar2.Name = "toolBar2";
			this.toolBar2.ShowToolTips = true;
			this.toolBar2.Size = new System.Drawing.Size(56, 26);
			this.toolBar2.TabIndex = 6;
			this.toolBar2.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar2_ButtonClick);
			// 
			// toolBarButton10
			// 
			this.toolBarButton10.ImageIndex = 2;
			this.toolBarButton10.Name = "toolBarButton10";
			this.toolBarButton10.Tag = "PROJECT_MANAGER";
			this.toolBarButton10.ToolTipText = "Project Manager";
			// 
			// toolBarButton14
			// 
			this.toolBarButton14.Name = "toolBarButton14";
			this.toolBarButton14.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarBtnActiveCommand
			// 
			this.toolBarBtnActiveCommand.ImageIndex = 9;
			this.toolBarBtnActiveCommand.Name = "toolBarBtnActiveCommand";
			this.toolBarBtnActiveCommand.Tag = "TOOL_SETTINGS";
			this.toolBarBtnActiveCommand.ToolTipText = "Tool Settings for Current Command";
			// 
			// MainToolbarForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(279, 28);
			this.Controls.Add(this.toolBar2);
			this.Controls.Add(this.txtShortcut);
			this.Controls.Add(this.toolBar1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MainToolbarForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "PELTELIN Landscape";			
			this.Load += new System.EventHandler(this.MainToolbarForm_Load);
			this.Activated += new System.EventHandler(this.MainToolbarForm_Activated);
			this.Move += new System.EventHandler(this.Form1_Move);
			this.FormClosing += new FormClosingEventHandler(MainToolbarForm_FormClosing);
			this.ResumeLayout(false);
			this.PerformLayout();

			}
		#endregion
		/// <summary>
		/// The widths must be recorded before RefreshToolbar, because it assigns one of them to
		/// Width. Without that, it would set the form width to zero.
		/// </summary>
		private void MainToolbarForm_Load(object sender, System.EventArgs e)
			{				
			this.ProjectManager = new ProjectManagerForm(App);
			this.CurrentItemSettings = new CurrentItemSettingsForm(App);		
			this.ExistingItemSettings = new ExistingItemSettingsForm(App);
			this.GenerateReports = new GenerateReportsForm(App);
			this.ToolSettings = new ToolSettingsForm(App);
			this.ModalItemSettings = new ItemSettingsForm(App);
			this.ToolBarMaxWidth = this.Width;
			this.ToolBarMinWidth = this.ToolBarMaxWidth - 29;			
			RefreshToolbar();
			}

		/// <summary>
		/// Place New Item (index 0) and Current Item Settings (index 3) are usable only while a
		/// current item node exists. RunShortcutCommand repeats the same check. Focusing the box
		/// sends typed keys straight to the shortcut handler.
		/// </summary>
		private void MainToolbarForm_Activated(object sender, System.EventArgs e)
			{
			if (App.MainForm.CurrentItemSettings.CurrentItemNode == null)
				{
				this.toolBar1.Buttons[0].Enabled = false;
				this.toolBar1.Buttons[3].Enabled = false;
				}
			else
				{
				this.toolBar1.Buttons[0].Enabled = true;
				this.toolBar1.Buttons[3].Enabled = true;
				}
			this.txtShortcut.Focus();
			}

		/// <summary>
		/// If AllowToClose is false and the path returned by App.SendMessage is non-empty, the
		/// close is cancelled and App.UnloadMdlApp is called instead. An empty path lets the window
		/// close normally.
		/// </summary>
		private void MainToolbarForm_FormClosing(object sender, FormClosingEventArgs e)
			{	
			if (AllowToClose)
				{
				CloseChildForms();
				return;
				}
			else
				{
				string MainDgnPath = App.SendMessage("GetMdlFullPath");
				
				if (MainDgnPath=="")
					{
					CloseChildForms();
					return;
					}
				else
					{					
					e.Cancel = true;
	
					App.UnloadMdlApp();
					return;
					}
				}
			}

		/// <summary>
		/// The null checks cover a close that arrives before Load has created the child forms.
		/// </summary>
		private void CloseChildForms()
			{
			// Closes all the child forms if the main form is asked to close.
			if (this.CurrentItemSettings != null) this.CurrentItemSettings.Close();							
			if (this.ExistingItemSettings != null) this.ExistingItemSettings.Close();
			if (this.GenerateReports != null) this.GenerateReports.Close();
			if (this.ProjectManager != null) this.ProjectManager.Close();
			if (this.ModalItemSettings != null) this.ModalItemSettings.Close();
			if (this.ToolSettings != null) this.ToolSettings.Close();
			}

		private void Form1_Move(object sender, System.EventArgs e)
			{	
			this.MoveChildForms(); 
			}

		/// <summary>
		/// Indexes 0 to 6 and 0 to 2 match the seven and three buttons added in
		/// InitializeComponent, separators included. Adding or removing a button shifts these
		/// indexes and every hard-coded index in this class.
		/// </summary>
		private void AllButtonsOff()
			{
			this.toolBar1.Buttons[0].Pushed = false;
			this.toolBar1.Buttons[1].Pushed = false;
			this.toolBar1.Buttons[2].Pushed = false;
			this.toolBar1.Buttons[3].Pushed = false;
			this.toolBar1.Buttons[4].Pushed = false;
			this.toolBar1.Buttons[5].Pushed = false;
			this.toolBar1.Buttons[6].Pushed = false;
			this.toolBar2.Buttons[0].Pushed = false;
			this.toolBar2.Buttons[1].Pushed = false;
			this.toolBar2.Buttons[2].Pushed = false;
			
			}

		/// <summary>
		/// Clearing CurrentCommand before RefreshToolbar makes the toolbar shrink to its minimum
		/// width and hides the tool settings form. The button is pushed after AllButtonsOff,
		/// because that call would otherwise clear it again.
		/// </summary>
		internal void ShowProjectManager()
			{			
			App.SendMessage("StartDefaultCommand");			
			App.CurrentCommand = "";
			this.RefreshToolbar();
			this.HideCurrentItemSettings();
			this.HideToolSettings();			
			this.HideExistingItemSettings();
			this.HideGenerateReports();
			this.ProjectManager.Show();
			AllButtonsOff();
			this.toolBar2.Buttons[0].Pushed = true;
			}

		/// <summary>
		/// Moves focus to App.MainForm before hiding. The button is unpushed even when the form was
		/// already hidden, so Show and Hide can be called in any order.
		/// </summary>
		internal void HideProjectManager()
			{									
			if (ProjectManager.Visible)
				{
				App.MainForm.Focus();
				ProjectManager.Hide();
				}
			this.toolBar2.Buttons[0].Pushed = false;
			}

		internal void ShowCurrentItemSettings()
			{			
			App.SendMessage("StartDefaultCommand");
			this.HideProjectManager();			
			this.HideToolSettings();			
			this.HideExistingItemSettings();
			this.HideGenerateReports();
			AllButtonsOff();			
			this.toolBar1.Buttons[3].Pushed = true;
			this.CurrentItemSettings.Show();			
			}

		internal void HideCurrentItemSettings()
			{												
			if (CurrentItemSettings.Visible)
				{
				App.MainForm.Focus();
				CurrentItemSettings.Hide();
				}		
			this.toolBar1.Buttons[3].Pushed = false;
			}

		internal void ShowGenerateReports()
			{
			App.SendMessage("StartDefaultCommand");
			this.HideProjectManager();			
			this.HideToolSettings();
			this.HideCurrentItemSettings();
			this.HideExistingItemSettings();
			AllButtonsOff();			
			this.toolBar1.Buttons[6].Pushed = true;			
			this.GenerateReports.Show();						
			}

		internal void HideGenerateReports()
			{				
			if (GenerateReports.Visible)
				{
				App.MainForm.Focus();
				GenerateReports.Hide();
				}			
			this.toolBar1.Buttons[6].Pushed = false;
			}

		/// <summary>
		/// Unlike the other Show methods, this one changes no button state, because no toolbar
		/// button toggles this form.
		/// </summary>
		internal void ShowExistingItemSettings()
			{			
			App.SendMessage("StartDefaultCommand");
			this.HideProjectManager();			
			this.HideToolSettings();
			this.HideCurrentItemSettings();
			this.HideGenerateReports();
			this.ExistingItemSettings.Show();			
			}

		internal void HideExistingItemSettings()
			{						
			if (ExistingItemSettings.Visible)
				{
				App.MainForm.Focus();
				ExistingItemSettings.Hide();
				}
			}

		/// <summary>
		/// BoundsSpecified.Location means only x and y are applied, and the zero width and height
		/// are ignored. The other forms are hidden directly, so focus is not moved to App.MainForm
		/// here.
		/// </summary>
		internal void ShowToolSettings(int x, int y)
			{
			AllButtonsOff();
			this.toolBar2.Buttons[2].Pushed = true;
			this.ToolSettings.SetBounds(x, y, 0, 0, BoundsSpecified.Location);
			this.ToolSettings.Show();
			this.ToolSettings.Refresh();
			this.ProjectManager.Hide();
			this.CurrentItemSettings.Hide();
			this.ExistingItemSettings.Hide();
			this.GenerateReports.Hide();
		
			}

		/// <summary>
		/// Same as the overload with coordinates, except that the forms are placed under the
		/// toolbar by MoveChildForms instead of at a given point.
		/// </summary>
		internal void ShowToolSettings()
			{
			AllButtonsOff();			
			this.toolBar2.Buttons[2].Pushed = true;
			this.MoveChildForms();
			
			this.ToolSettings.Show();
			this.ToolSettings.Refresh();
			this.ProjectManager.Hide();
			this.CurrentItemSettings.Hide();
			this.ExistingItemSettings.Hide();
			this.GenerateReports.Hide();
			}

		internal void HideToolSettings()
			{
			if (ToolSettings.Visible)
				{
				App.MainForm.Focus();
				ToolSettings.Hide();
				}
			this.toolBar2.Buttons[2].Pushed = false;
			}

		/// <summary>
		/// Children are placed 14 pixels below the window's bottom edge. For example, a window at
		/// (100, 50) that is 54 high gives (100, 118) for GenerateReports and ToolSettings, and
		/// (95, 113) for the others. The null checks matter because Move can fire before Load
		/// creates the forms.
		/// </summary>
		internal void MoveChildForms()
			{
			Point Position = new Point(0,0);
			int x = this.Location.X;
			int y = this.Location.Y;
			Position.X = x;
			Position.Y = y + this.Size.Height + 14;
			if (this.ProjectManager != null) this.ProjectManager.SetDesktopLocation(Position.X - 5, Position.Y - 5);			
			if (this.CurrentItemSettings != null) this.CurrentItemSettings.SetDesktopLocation(Position.X - 5, Position.Y - 5);			
			if (this.ExistingItemSettings != null) this.ExistingItemSettings.SetDesktopLocation(Position.X - 5, Position.Y - 5);			
			if (this.GenerateReports != null) this.GenerateReports.SetDesktopLocation(Position.X, Position.Y);
			if (this.ToolSettings != null) this.ToolSettings.SetDesktopLocation(Position.X, Position.Y);
			if (this.ModalItemSettings != null) this.ModalItemSettings.SetDesktopLocation(Position.X - 5, Position.Y - 5);
			}

		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
			{	
			this.HandleToolbarButtonClick(e);
			}
		
		private void toolBar2_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
			{
			this.HandleToolbarButtonClick(e);
			}

		/// <summary>
		/// The Tag is upper-cased before comparison. A button without a Tag throws inside the try,
		/// leaves the tag empty and matches no branch. The toggle branches read Pushed as set by
		/// the Show and Hide methods: a pushed button hides its form, otherwise the form is shown.
		/// </summary>
		private void HandleToolbarButtonClick(System.Windows.Forms.ToolBarButtonClickEventArgs e)
			{
			string buttonTag = "";
			try{buttonTag = e.Button.Tag.ToString(); buttonTag = buttonTag.ToUpper();}
			catch {}

			if (buttonTag == "PLACE_NEW_ITEM")
				{
					App.MainForm.CurrentItemSettings.PlaceItem();
				return;
				}

			if (buttonTag == "EDIT_EXISTING_ITEM")
				
				{
				App.MainForm.ToolSettings.InitiateCommand(buttonTag);
				return;
				}

			if (buttonTag == "MATCH_EXISTING_ITEM")
				{
				App.MainForm.ToolSettings.InitiateCommand(buttonTag);	
				}					

			if (buttonTag == "PLACE_QUANTITY_LABEL")
				{
				App.MainForm.ToolSettings.InitiateCommand(buttonTag);				
				}
			if (buttonTag == "GENERATE_REPORTS")
				{
				if (e.Button.Pushed)
					HideGenerateReports();					
				else
					ShowGenerateReports();				
				return;
				}

			if (buttonTag == "CURRENT_ITEM_SETTINGS")
				{
				if (e.Button.Pushed)
					HideCurrentItemSettings();					
				else
					ShowCurrentItemSettings();				
				return;
				}

			if (buttonTag == "CURRENT_DGN_ITEMS")
				{				
				if (e.Button.Pushed)
					HideProjectManager();
				else
					ShowProjectManager();				
				return;
				}			

			if (buttonTag == "PROJECT_MANAGER")
				{								
				if (e.Button.Pushed)
					HideProjectManager();					
				else
					ShowProjectManager();				
				return;
				}

			if (buttonTag == "TOOL_SETTINGS")
				{				
				if (e.Button.Pushed)
					HideToolSettings();					
				else
					ShowToolSettings();				
				}

			}	


		/// <summary>
		/// True when a file exists at App.GlobalDocumentPath.
		/// </summary>
		private bool ProjectSourceExists()
			{
			bool exists = false;
			exists = File.Exists(this.App.GlobalDocumentPath);
			
			return exists;			
			}

		private bool ProjectListExists()
			{
			return false;
			}

		/// <summary>
		/// Only clears the command and narrows the window. The active command button and the tool
		/// settings form are left as they are, whereas RefreshToolbar updates both.
		/// </summary>
		internal void RemoveCurrentCommand()
			{
			App.CurrentCommand = "";
			this.Width = this.ToolBarMinWidth;
			}

		/// <summary>
		/// A non-empty CurrentCommand widens the window to reveal the active command button and
		/// shows tool settings if hidden; an empty one reverses all three. A null CurrentCommand
		/// throws on Length and ends up in the message box.
		/// </summary>
		internal void RefreshToolbar()
			{
			try
				{
				if (this.App.CurrentCommand.Length > 0)
					{
					this.toolBarBtnActiveCommand.Visible = true;
					this.toolBarBtnActiveCommand.Enabled = true;
					this.Width = this.ToolBarMaxWidth;
					if (!App.MainForm.ToolSettings.Visible)
						{
						App.MainForm.ShowToolSettings();
						}	
					}
				else
					{
					this.toolBarBtnActiveCommand.Visible = false;
					this.toolBarBtnActiveCommand.Enabled = false;
					this.Width = this.ToolBarMinWidth;
					if (App.MainForm.ToolSettings.Visible)
						{
						App.MainForm.HideToolSettings();
						}
					}
				}
			catch (Exception Ex)
				{
				App.ShowMessageBox("\n" + Ex.Message);
				}
			}

		/// <summary>
		/// The text is read before the box is cleared, so the command still receives it. Space is
		/// treated like Enter, and Esc just clears the box. Handled stops the key's character from
		/// being inserted. Tab is dealt with in KeyUp.
		/// </summary>
		private void txtShortcut_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
			{
			string Shortcut = this.txtShortcut.Text.Trim();
			int keyvalue = (int) e.KeyChar;
			// known keyevent values//			
			//tab = 9 //enter = 13// space = 32//esc = 27
			if (keyvalue == 27) 
				{
				e.Handled = true;
				this.txtShortcut.Text = "";
				return;			
				}

			if (keyvalue == 32)
				{
				keyvalue = 13;
				}
			
			if (keyvalue == 13)
				{
				e.Handled = true;
				this.txtShortcut.Text = "";
				this.RunShortcutCommand(Shortcut);
				}
			}

		/// <summary>
		/// XPath 1.0 string literals have no escape sequence, so the quote kind is chosen to suit
		/// the value. A value containing both kinds is split with concat. For example, a'b"c
		/// becomes concat('a',"'",'b"c').
		/// </summary>
		private static string XPathLiteral(string value)
			{
			if (value.IndexOf('\'') < 0) return "'" + value + "'";
			if (value.IndexOf('"') < 0) return "\"" + value + "\"";
			return "concat('" + value.Replace("'", "',\"'\",'") + "')";
			}

		/// <summary>
		/// An empty shortcut returns before the running command is stopped. Exceptions from the
		/// lookups are swallowed, leaving itemNode null, so nothing opens. Whenever a node is
		/// found, the project document is saved, even if the item already came from it.
		/// </summary>
		internal void RunShortcutCommand(string shortcut)
			{								
			if (shortcut.Length < 1) return;			
			// stop any command
			App.SendMessage("StartDefaultCommand");
			System.Xml.XmlNode itemNode = null;
			try
				{
				// Finds the first Item whose shortcut attribute matches exactly. XPath comparison
				// is case-sensitive and the box upper-cases what is typed, so a lower-case
				// shortcut attribute can never match typed text.
				itemNode = App.ProjectDocument.SelectSingleNode("//Categories/Category/Items/Item[@shortcut=" + XPathLiteral(shortcut) + "]");
				if (itemNode == null)
					{					
					itemNode = App.GlobalDocument.SelectSingleNode("//Categories/Category/Items/Item[@shortcut=" + XPathLiteral(shortcut) + "]");
					if (itemNode == null)											
						return;		
		
					// An item found only in the global document is copied in through
					// App.AddToProject, and the returned node is used from then on. A null result
					// ends the command.
					System.Xml.XmlNode tmpNode = App.AddToProject(itemNode);
					if (tmpNode == null) return;
					itemNode = tmpNode;
					}
				}
			catch {}

			if (itemNode != null)
				{
				App.ProjectDocument.Save(App.ProjectDocumentPath);
				App.MainForm.CurrentItemSettings.BuildItemEdit(itemNode);					
				App.MainForm.ShowCurrentItemSettings();
				this.txtShortcut.Text = "";
				}
			
			
			if (App.MainForm.CurrentItemSettings.CurrentItemNode == null)
				{
				App.MainForm.toolBar1.Buttons[0].Enabled = false;
				App.MainForm.toolBar1.Buttons[3].Enabled = false;
				}
			else
				{
				App.MainForm.toolBar1.Buttons[0].Enabled = true;
				App.MainForm.toolBar1.Buttons[3].Enabled = true;
				}			
			}

		
		/// <summary>
		/// Tab runs the shortcut the same way Enter does in KeyPress, but it is caught here on key
		/// release.
		/// </summary>
		private void txtShortcut_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
			{
			if(e.KeyCode == Keys.Tab)
				{
				string shortcut = this.txtShortcut.Text.Trim();
				this.txtShortcut.Text = "";
				this.RunShortcutCommand(shortcut);
				e.Handled = true;
				}
			}

		}	
	}
