/*
 * Hosts one floating, borderless toolbar window inside the CAD application. LoadToolbar reads the
 * semicolon-separated ToolbarItems list, finds each item's XML file under the UI.Menus or
 * UI.Buttons folders of each configured UI directory, and adds it to the DotNetBar bar as a
 * drop-down menu or a single command button. Menu files expand recursively into ButtonItems whose
 * Tag holds a MenuItemStruct; button files give one ButtonItem whose Tag holds a ButtonItemStruct;
 * clicks pass the stored command string to App.SendAppKeyin. Mouse handlers on the form, panels
 * and bar share one set of drag flags, so the same press can either drag the window or open a
 * menu. A right-click context menu changes color, opacity, autohide and shortcut display, and
 * window size and position are set from the summed item widths through App's location methods.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using System.Xml;

using BRIVABEX;
using BRIVABEX.Dialogs;
using BRIVABEX.Helpers;

using DevComponents.DotNetBar;

using File = System.IO.File;
using Path = System.IO.Path;

namespace APP.Bradelio.Toolbars
{
	/// <summary>
	/// The form is created off-screen at (-1000, -1000) with no border or taskbar entry, and
	/// becomes visible only when LoadToolbar positions it with SetAnchoredLocation.
	/// </summary>
	internal class ToolbarForm : Form
	{
		/// <summary>
		/// Saved offsets passed to SetAnchoredLocation at the end of LoadToolbar; they are read
		/// together with ToolbarAnchor.
		/// </summary>
		internal int ToolbarX;
		internal int ToolbarY;
		/// <summary>
		/// Size recorded at the end of a successful LoadToolbar; MenubarForm_Activated restores it
		/// each time the window is activated, so it stays (0,0) until the first load.
		/// </summary>
		internal Size ToolbarSize;

		/// <summary>
		/// Settings strings supplied from outside the form; each is read as text and compared to
		/// fixed literals, never parsed as a number or enum.
		/// </summary>
		internal string ToolbarName = "";
		/// <summary>
		/// Semicolon-separated subfolder names searched below UI.Menus and UI.Buttons; an empty
		/// string splits into one empty entry, so the folders themselves are searched.
		/// </summary>
		internal string ToolbarSearch = "";
		/// <summary>
		/// Semicolon-separated item names in display order; a leading "|" on a name starts a new
		/// visual group, e.g. "File;|Draw" gives two items with a divider before Draw.
		/// </summary>
		internal string ToolbarItems = "";
		/// <summary>
		/// One of RED, GREEN, SILVER, GOLD, ORANGE, PURPLE, SUNBURST; any other value, including
		/// "BLUE" and "", selects the blue scheme.
		/// </summary>
		internal string ToolbarColor = "";
		/// <summary>
		/// One of "100", "90", "80", "70", "60", "50"; other values leave the current Opacity
		/// unchanged in SetToolbarOpacity.
		/// </summary>
		internal string ToolbarOpacity = "";
		/// <summary>
		/// Anchor name passed through to App; any value other than NONE (compared
		/// case-insensitively) also registers the window as pinned.
		/// </summary>
		internal string ToolbarAnchor = "";
		internal string ToolbarActive = "True";

		/// <summary>
		/// List of MenuItemStruct entries for every loaded menu item and button, rebuilt from empty
		/// on each LoadToolbar.
		/// </summary>
		internal ArrayList MenuItems;
		/// <summary>
		/// Full paths of the XML files that actually produced a bar item, replaced with a new list
		/// on each load.
		/// </summary>
		internal ArrayList FoundFilePaths;

		private Application App;

        /// <summary>
        /// Drag state shared by the mouse and popup handlers: LeftButtonDown arms a drag,
        /// FormDragging marks a drag in progress, and FormDragged stays set after release so the
        /// following button click or popup can be suppressed.
        /// </summary>
        private Point MouseDownPoint = new Point();
		private Boolean LeftButtonDown = false;
		private Boolean FormDragging = false;
		private Boolean FormDragged = false;
		/// <summary>
		/// Form location at the moment the drag was armed; each move adds the cursor delta to it
		/// rather than to the current location, so rounding never accumulates.
		/// </summary>
		private Point SavedFormLocation;
		/// <summary>
		/// MenuCounter numbers each found bar item (stored as ItemNumber); MenuItemCounter is reset
		/// per bar item and counts its menu entries.
		/// </summary>
		private Int32 MenuCounter = 0;
		private Int32 MenuItemCounter = 0;
		/// <summary>
		/// Number of bar items that loaded successfully; LoadToolbar reports failure when it stays
		/// zero.
		/// </summary>
		private Int32 BarItemsCount = 0;
		/// <summary>
		/// Set by activation or by a plain left click, cleared on deactivation; popups opened
		/// without the left button are cancelled while it is false.
		/// </summary>
		private bool HasFocus = false;

		/// <summary>
		/// Assigned only in menuItem_MouseLeave and used by menuItem_MouseEnter to collapse a
		/// sibling that was expanded before.
		/// </summary>
		private ButtonItem PreviousButtonItem;
		/// <summary>
		/// Pointer position inside the last menu item with an image command, as recorded by
		/// menuItem_MouseMove; menuItem_Click compares its X to 23.
		/// </summary>
		private Point MenuMouseLocation = new Point();
		/// <summary>
		/// Bar item whose menu is being built; LoadMenuItems stores it into every MenuItemStruct it
		/// creates.
		/// </summary>
		private ButtonItem CurrentBarItem;
		/// <summary>
		/// Running count used only to give each new bar ButtonItem a distinct name such as
		/// "buttonItem3".
		/// </summary>
		private Int32 ProgressCounter = 0;
		private MenuItem CTX_SAVE_SETTINGS;
		private MenuItem CTX_CHANGE_SCREEN;
		private ContextMenu contextMenu1;
        private MenuItem CTX_ABOUT;
		private MenuItem CTX_EXIT_SEPARATOR;
		private MenuItem CTX_EXIT;
		private PanelEx MenubarBackPanel;
		private PanelEx MenubarGripPanel;
		private PanelEx MenubarBarPanel;
		private Bar MenubarBar;
		private MenuItem CTX_RELOAD;
        private MenuItem CTX_SHOW_SHORTCUTS;
		private MenuItem CTX_EDIT_MODE;
        private MenuItem CTX_COLOR;
        private MenuItem CTX_COLOR_BLUE;
        private MenuItem CTX_COLOR_GREEN;
        private MenuItem CTX_COLOR_SILVER;
        private MenuItem CTX_COLOR_RED;
		private MenuItem CTX_OPACITY;
		private MenuItem CTX_OPACITY_100;
		private MenuItem CTX_OPACITY_90;
		private MenuItem CTX_OPACITY_80;
		private MenuItem CTX_OPACITY_70;
		private MenuItem CTX_OPACITY_60;
		private MenuItem CTX_OPACITY_50;
		private MenuItem menuItem11;
		private ImageList Grip_Images;
		private MenuItem CTX_USER_GUIDE;
		private MenuItem menuItem2;
		private MenuItem CTX_COLOR_GOLD;
		private MenuItem CTX_COLOR_ORANGE;
		private MenuItem CTX_COLOR_PURPLE;
		private System.ComponentModel.IContainer components = null;
        private MenuItem CTX_COLOR_SUNBURST;
        private MenuItem menuItem4;
        private MenuItem CTX_USE_AUTOHIDE;
		private MenuItem menuItem1;

		/// <summary>
		/// App must be set before anything calls the location wrappers or LoadToolbar, which all
		/// delegate to it.
		/// </summary>
		internal ToolbarForm(Application app)
		{
			App = app;

			InitializeComponent();

			ToolbarSize.Width = 0;
			ToolbarSize.Height = 0;

			FoundFilePaths = new ArrayList();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Only managed components are released when called from Dispose; the base call runs in
			// both cases.
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolbarForm));
			this.CTX_SAVE_SETTINGS = new System.Windows.Forms.MenuItem();
			this.CTX_CHANGE_SCREEN = new System.Windows.Forms.MenuItem();
			this.contextMenu1 = new System.Windows.Forms.ContextMenu();
			this.CTX_SHOW_SHORTCUTS = new System.Windows.Forms.MenuItem();
			this.CTX_USE_AUTOHIDE = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR_RED = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR_BLUE = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR_ORANGE = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR_PURPLE = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR_GREEN = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR_SILVER = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR_GOLD = new System.Windows.Forms.MenuItem();
			this.CTX_COLOR_SUNBURST = new System.Windows.Forms.MenuItem();
			this.CTX_OPACITY = new System.Windows.Forms.MenuItem();
			this.CTX_OPACITY_100 = new System.Windows.Forms.MenuItem();
			this.CTX_OPACITY_90 = new System.Windows.Forms.MenuItem();
			this.CTX_OPACITY_80 = new System.Windows.Forms.MenuItem();
			this.CTX_OPACITY_70 = new System.Windows.Forms.MenuItem();
			this.CTX_OPACITY_60 = new System.Windows.Forms.MenuItem();
			this.CTX_OPACITY_50 = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem11 = new System.Windows.Forms.MenuItem();
			this.CTX_EDIT_MODE = new System.Windows.Forms.MenuItem();
			this.CTX_RELOAD = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.CTX_ABOUT = new System.Windows.Forms.MenuItem();
			this.CTX_USER_GUIDE = new System.Windows.Forms.MenuItem();
			this.CTX_EXIT_SEPARATOR = new System.Windows.Forms.MenuItem();
			this.CTX_EXIT = new System.Windows.Forms.MenuItem();
			this.MenubarBackPanel = new DevComponents.DotNetBar.PanelEx();
			this.MenubarGripPanel = new DevComponents.DotNetBar.PanelEx();
			this.MenubarBarPanel = new DevComponents.DotNetBar.PanelEx();
			this.MenubarBar = new DevComponents.DotNetBar.Bar();
			this.Grip_Images = new System.Windows.Forms.ImageList(this.components);
			this.MenubarBackPanel.SuspendLayout();
			this.MenubarBarPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.MenubarBar)).BeginInit();
			this.SuspendLayout();
			// 
			// CTX_SAVE_SETTINGS
			// 
			this.CTX_SAVE_SETTINGS.Index = 6;
			this.CTX_SAVE_SETTINGS.Text = "&Save Settings";
			this.CTX_SAVE_SETTINGS.Click += new System.EventHandler(this.CTX_SAVE_SETTINGS_Click);
			// 
			// CTX_CHANGE_SCREEN
			// 
			this.CTX_CHANGE_SCREEN.Index = 9;
			this.CTX_CHANGE_SCREEN.Text = "&Change Screen";
			this.CTX_CHANGE_SCREEN.Click += new System.EventHandler(this.CTX_CHANGE_SCREEN_Click);
			// 
			// contextMenu1
			// 
			this.contextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.CTX_SHOW_SHORTCUTS,
																						 this.CTX_USE_AUTOHIDE,
																						 this.menuItem4,
																						 this.CTX_COLOR,
																						 this.CTX_OPACITY,
																						 this.menuItem1,
																						 this.CTX_SAVE_SETTINGS,
																						 this.menuItem11,
																						 this.CTX_EDIT_MODE,
																						 this.CTX_CHANGE_SCREEN,
																						 this.CTX_RELOAD,
																						 this.menuItem2,
																						 this.CTX_ABOUT,
																						 this.CTX_USER_GUIDE,
																						 this.CTX_EXIT_SEPARATOR,
																						 this.CTX_EXIT});
			this.contextMenu1.Popup += new System.EventHandler(this.contextMenu1_Popup);
			// 
			// CTX_SHOW_SHORTCUTS
			// 
			this.CTX_SHOW_SHORTCUTS.Index = 0;
			this.CTX_SHOW_SHORTCUTS.Text = "Sho&w Shortcuts";
			this.CTX_SHOW_SHORTCUTS.Click += new System.EventHandler(this.CTX_SHOW_SHORTCUTS_Click);
			// 
			// CTX_USE_AUTOHIDE
			// 
			this.CTX_USE_AUTOHIDE.Index = 1;
			this.CTX_USE_AUTOHIDE.Text = "&Use Autohide";
			this.CTX_USE_AUTOHIDE.Click += new System.EventHandler(this.CTX_USE_AUTOHIDE_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Index = 2;
			this.menuItem4.Text = "-";
			// 
			// CTX_COLOR
			// 
			this.CTX_COLOR.Index = 3;
			this.CTX_COLOR.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.CTX_COLOR_RED,
																					   this.CTX_COLOR_BLUE,
																					   this.CTX_COLOR_ORANGE,
																					   this.CTX_COLOR_PURPLE,
																					   this.CTX_COLOR_GREEN,
																					   this.CTX_COLOR_SILVER,
																					   this.CTX_COLOR_GOLD,
																					   this.CTX_COLOR_SUNBURST});
			this.CTX_COLOR.Text = "&Color";
			// 
			// CTX_COLOR_RED
			// 
			this.CTX_COLOR_RED.Index = 0;
			this.CTX_COLOR_RED.Text = "&Red";
			this.CTX_COLOR_RED.Click += new System.EventHandler(this.CTX_COLOR_RED_Click);
			// 
			// CTX_COLOR_BLUE
			// 
			this.CTX_COLOR_BLUE.Index = 1;
			this.CTX_COLOR_BLUE.Text = "&Blue";
			this.CTX_COLOR_BLUE.Click += new System.EventHandler(this.CTX_COLOR_BLUE_Click);
			// 
			// CTX_COLOR_ORANGE
			// 
			this.CTX_COLOR_ORANGE.Checked = true;
			this.CTX_COLOR_ORANGE.Index = 2;
			this.CTX_COLOR_ORANGE.Text = "O&range";
			this.CTX_COLOR_ORANGE.Click += new System.EventHandler(this.CTX_COLOR_ORANGE_Click);
			// 
			// CTX_COLOR_PURPLE
			// 
			this.CTX_COLOR_PURPLE.Index = 3;
			this.CTX_COLOR_PURPLE.Text = "&Purple";
			this.CTX_COLOR_PURPLE.Click += new System.EventHandler(this.CTX_COLOR_PURPLE_Click);
			// 
			// CTX_COLOR_GREEN
			// 
			this.CTX_COLOR_GREEN.Index = 4;
			this.CTX_COLOR_GREEN.Text = "&Green";
			this.CTX_COLOR_GREEN.Click += new System.EventHandler(this.CTX_COLOR_GREEN_Click);
			// 
			// CTX_COLOR_SILVER
			// 
			this.CTX_COLOR_SILVER.Index = 5;
			this.CTX_COLOR_SILVER.Text = "&Silver";
			this.CTX_COLOR_SILVER.Click += new System.EventHandler(this.CTX_COLOR_SILVER_Click);
			// 
			// CTX_COLOR_GOLD
			// 
			this.CTX_COLOR_GOLD.Index = 6;
			this.CTX_COLOR_GOLD.Text = "G&old";
			this.CTX_COLOR_GOLD.Click += new System.EventHandler(this.CTX_COLOR_GOLD_Click);
			// 
			// CTX_COLOR_SUNBURST
			// 
			this.CTX_COLOR_SUNBURST.Index = 7;
			this.CTX_COLOR_SUNBURST.Text = "S&unburst";
			this.CTX_COLOR_SUNBURST.Click += new System.EventHandler(this.CTX_COLOR_SUNBURST_Click);
			// 
			// CTX_OPACITY
			// 
			this.CTX_OPACITY.Index = 4;
			this.CTX_OPACITY.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.CTX_OPACITY_100,
																						 this.CTX_OPACITY_90,
																						 this.CTX_OPACITY_80,
																						 this.CTX_OPACITY_70,
																						 this.CTX_OPACITY_60,
																						 this.CTX_OPACITY_50});
			this.CTX_OPACITY.Text = "&Opacity";
			// 
			// CTX_OPACITY_100
			// 
			this.CTX_OPACITY_100.Checked = true;
			this.CTX_OPACITY_100.Index = 0;
			this.CTX_OPACITY_100.Text = "100% (Not Transparent)";
			this.CTX_OPACITY_100.Click += new System.EventHandler(this.CTX_OPACITY_100_Click);
			// 
			// CTX_OPACITY_90
			// 
			this.CTX_OPACITY_90.Index = 1;
			this.CTX_OPACITY_90.Text = "90%";
			this.CTX_OPACITY_90.Click += new System.EventHandler(this.CTX_OPACITY_90_Click);
			// 
			// CTX_OPACITY_80
			// 
			this.CTX_OPACITY_80.Index = 2;
			this.CTX_OPACITY_80.Text = "80%";
			this.CTX_OPACITY_80.Click += new System.EventHandler(this.CTX_OPACITY_80_Click);
			// 
			// CTX_OPACITY_70
			// 
			this.CTX_OPACITY_70.Index = 3;
			this.CTX_OPACITY_70.Text = "70%";
			this.CTX_OPACITY_70.Click += new System.EventHandler(this.CTX_OPACITY_70_Click);
			// 
			// CTX_OPACITY_60
			// 
			this.CTX_OPACITY_60.Index = 4;
			this.CTX_OPACITY_60.Text = "60%";
			this.CTX_OPACITY_60.Click += new System.EventHandler(this.CTX_OPACITY_60_Click);
			// 
			// CTX_OPACITY_50
			// 
			this.CTX_OPACITY_50.Index = 5;
			this.CTX_OPACITY_50.Text = "50%";
			this.CTX_OPACITY_50.Click += new System.EventHandler(this.CTX_OPACITY_50_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 5;
			this.menuItem1.Text = "-";
			// 
			// menuItem11
			// 
			this.menuItem11.Index = 7;
			this.menuItem11.Text = "-";
			// 
			// CTX_EDIT_MODE
			// 
			this.CTX_EDIT_MODE.Index = 8;
			this.CTX_EDIT_MODE.Text = "&Edit Toolbar";
			this.CTX_EDIT_MODE.Click += new System.EventHandler(this.CTX_EDIT_MODE_Click);
			// 
			// CTX_RELOAD
			// 
			this.CTX_RELOAD.Index = 10;
			this.CTX_RELOAD.Text = "&Reload";
			this.CTX_RELOAD.Click += new System.EventHandler(this.CTX_RELOAD_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.Index = 11;
			this.menuItem2.Text = "-";
			// 
			// CTX_ABOUT
			// 
			this.CTX_ABOUT.Index = 12;
			this.CTX_ABOUT.Text = "&About Bradelio UI...";
			this.CTX_ABOUT.Click += new System.EventHandler(this.CTX_ABOUT_Click);
			// 
			// CTX_USER_GUIDE
			// 
			this.CTX_USER_GUIDE.Index = 13;
			this.CTX_USER_GUIDE.Text = "&Help (User Guide)";
			this.CTX_USER_GUIDE.Click += new System.EventHandler(this.CTX_USER_GUIDE_Click);
			// 
			// CTX_EXIT_SEPARATOR
			// 
			this.CTX_EXIT_SEPARATOR.Index = 14;
			this.CTX_EXIT_SEPARATOR.Text = "-";
			// 
			// CTX_EXIT
			// 
			this.CTX_EXIT.Index = 15;
			this.CTX_EXIT.Text = "E&xit";
			this.CTX_EXIT.Click += new System.EventHandler(this.CTX_EXIT_Click);
			// 
			// MenubarBackPanel
			// 
			this.MenubarBackPanel.CanvasColor = System.Drawing.SystemColors.Control;
			this.MenubarBackPanel.Controls.Add(this.MenubarGripPanel);
			this.MenubarBackPanel.Controls.Add(this.MenubarBarPanel);
			this.MenubarBackPanel.Location = new System.Drawing.Point(16, 8);
			this.MenubarBackPanel.Name = "MenubarBackPanel";
			this.MenubarBackPanel.Size = new System.Drawing.Size(488, 208);
			this.MenubarBackPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.MenubarBackPanel.Style.BackColor1.Color = System.Drawing.Color.White;
			this.MenubarBackPanel.Style.BackColor2.Color = System.Drawing.Color.White;
			this.MenubarBackPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.MenubarBackPanel.Style.BorderColor.Color = System.Drawing.Color.Gray;
			this.MenubarBackPanel.Style.CornerDiameter = 10;
			this.MenubarBackPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.MenubarBackPanel.Style.GradientAngle = 90;
			this.MenubarBackPanel.TabIndex = 1;
			this.MenubarBackPanel.MouseMove += new System.Windows.Forms.MouseEventHandler(this.MenubarBackPanel_MouseMove);
			this.MenubarBackPanel.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MenubarBackPanel_MouseDown);
			this.MenubarBackPanel.MouseUp += new System.Windows.Forms.MouseEventHandler(this.MenubarBackPanel_MouseUp);
			// 
			// MenubarGripPanel
			// 
			this.MenubarGripPanel.CanvasColor = System.Drawing.SystemColors.Control;
			this.MenubarGripPanel.Location = new System.Drawing.Point(16, 16);
			this.MenubarGripPanel.Name = "MenubarGripPanel";
			this.MenubarGripPanel.Padding = new System.Windows.Forms.Padding(1, 2, 1, 2);
			this.MenubarGripPanel.Size = new System.Drawing.Size(40, 40);
			this.MenubarGripPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.MenubarGripPanel.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(255)), ((System.Byte)(192)));
			this.MenubarGripPanel.Style.BackColor2.Color = System.Drawing.Color.Green;
			this.MenubarGripPanel.Style.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("MenubarGripPanel.Style.BackgroundImage")));
			this.MenubarGripPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.MenubarGripPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.MenubarGripPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.MenubarGripPanel.Style.GradientAngle = 90;
			this.MenubarGripPanel.Style.MarginBottom = 4;
			this.MenubarGripPanel.Style.MarginTop = 4;
			this.MenubarGripPanel.TabIndex = 1;
			this.MenubarGripPanel.MouseMove += new System.Windows.Forms.MouseEventHandler(this.MenubarGripPanel_MouseMove);
			this.MenubarGripPanel.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MenubarGripPanel_MouseDown);
			this.MenubarGripPanel.MouseUp += new System.Windows.Forms.MouseEventHandler(this.MenubarGripPanel_MouseUp);
			// 
			// MenubarBarPanel
			// 
			this.MenubarBarPanel.CanvasColor = System.Drawing.SystemColors.Control;
			this.MenubarBarPanel.Controls.Add(this.MenubarBar);
			this.MenubarBarPanel.Location = new System.Drawing.Point(80, 16);
			this.MenubarBarPanel.Name = "MenubarBarPanel";
			this.MenubarBarPanel.Size = new System.Drawing.Size(392, 168);
			this.MenubarBarPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.MenubarBarPanel.Style.BackColor1.Color = System.Drawing.Color.White;
			this.MenubarBarPanel.Style.BackColor2.Color = System.Drawing.Color.Silver;
			this.MenubarBarPanel.Style.BorderColor.Color = System.Drawing.Color.Olive;
			this.MenubarBarPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.MenubarBarPanel.Style.GradientAngle = 90;
			this.MenubarBarPanel.TabIndex = 0;
			this.MenubarBarPanel.MouseMove += new System.Windows.Forms.MouseEventHandler(this.MenubarBarPanel_MouseMove);
			this.MenubarBarPanel.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MenubarBarPanel_MouseDown);
			this.MenubarBarPanel.MouseUp += new System.Windows.Forms.MouseEventHandler(this.MenubarBarPanel_MouseUp);
			// 
			// MenubarBar
			// 
			this.MenubarBar.AccessibleDescription = "DotNetBar Bar (MenubarBar)";
			this.MenubarBar.AccessibleName = "DotNetBar Bar";
			this.MenubarBar.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar;
			this.MenubarBar.AutoCreateCaptionMenu = false;
			this.MenubarBar.AutoHideAnimationTime = 0;
			this.MenubarBar.BarType = DevComponents.DotNetBar.eBarType.MenuBar;
			this.MenubarBar.ColorScheme.PredefinedColorScheme = DevComponents.DotNetBar.ePredefinedColorScheme.Blue2003;
			this.MenubarBar.Location = new System.Drawing.Point(96, 56);
			this.MenubarBar.MenuBar = true;
			this.MenubarBar.Name = "MenubarBar";
			this.MenubarBar.PaddingBottom = 0;
			this.MenubarBar.PaddingLeft = 0;
			this.MenubarBar.PaddingRight = 0;
			this.MenubarBar.PaddingTop = 0;
			this.MenubarBar.RoundCorners = false;
			this.MenubarBar.SaveLayoutChanges = false;
			this.MenubarBar.Size = new System.Drawing.Size(75, 24);
			this.MenubarBar.Stretch = true;
			this.MenubarBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
			this.MenubarBar.TabIndex = 0;
			this.MenubarBar.TabStop = false;
			this.MenubarBar.MouseUp += new System.Windows.Forms.MouseEventHandler(this.MenubarBar_MouseUp);
			this.MenubarBar.MouseMove += new System.Windows.Forms.MouseEventHandler(this.MenubarBar_MouseMove);
			this.MenubarBar.PopupOpen += new DevComponents.DotNetBar.DotNetBarManager.PopupOpenEventHandler(this.MenubarBar_PopupOpen);
			this.MenubarBar.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MenubarBar_MouseDown);
			// 
			// Grip_Images
			// 
			this.Grip_Images.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("Grip_Images.ImageStream")));
			this.Grip_Images.TransparentColor = System.Drawing.Color.Transparent;
			this.Grip_Images.Images.SetKeyName(0, "grip_red.ico");
			this.Grip_Images.Images.SetKeyName(1, "grip_green.ico");
			this.Grip_Images.Images.SetKeyName(2, "grip_blue.ico");
			this.Grip_Images.Images.SetKeyName(3, "grip_silver.ico");
			this.Grip_Images.Images.SetKeyName(4, "grip_orange.ico");
			this.Grip_Images.Images.SetKeyName(5, "grip_purple.ico");
			this.Grip_Images.Images.SetKeyName(6, "grip_gold.ico");
			// 
			// ToolbarForm
			// 
			this.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.AutoValidate = System.Windows.Forms.AutoValidate.Disable;
			this.BackColor = System.Drawing.SystemColors.Control;
			this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
			this.CausesValidation = false;
			this.ClientSize = new System.Drawing.Size(560, 224);
			this.ControlBox = false;
			this.Controls.Add(this.MenubarBackPanel);
			this.DoubleBuffered = true;
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.ImeMode = System.Windows.Forms.ImeMode.Off;
			this.Location = new System.Drawing.Point(-1000, -1000);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ToolbarForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Deactivate += new System.EventHandler(this.MenubarForm_Deactivate);
			this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.MenubarForm_MouseUp);
			this.Closed += new System.EventHandler(this.MenubarForm_Closed);
			this.Activated += new System.EventHandler(this.MenubarForm_Activated);
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MenubarForm_MouseDown);
			this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.MenubarForm_MouseMove);
			this.MenubarBackPanel.ResumeLayout(false);
			this.MenubarBarPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.MenubarBar)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Thin wrappers that pass this form to App, which owns the position logic for relative and
		/// anchored placement.
		/// </summary>
		internal Point GetRelativeLocation()
		{
			return App.GetRelativeLocation(this);
		}

		/// <summary>
		/// The anchor is passed by reference so App may return a different anchor value together
		/// with the location.
		/// </summary>
		internal Point GetAnchoredLocation(ref string anchor)
		{
			return App.GetAnchoredLocation(this, ref anchor);
		}

		internal void SetRelativeLocation(Int32 x, Int32 y)
		{
			App.SetRelativeLocation(this, x, y);
		}

		internal void SetAnchoredLocation(string anchor, Int32 x, Int32 y)
		{
			App.SetAnchoredLocation(this, anchor, x, y);
		}

		/// <summary>
		/// Transparency is enabled before Opacity is set; matching "80" gives Opacity 0.80, while
		/// an unknown string skips every branch and only refreshes.
		/// </summary>
		private void SetToolbarOpacity()
		{
			AllowTransparency = true;

			if (ToolbarOpacity == "100")
				Opacity =  (Double) 1.0;

			if (ToolbarOpacity == "90")
				Opacity =  (Double) 0.90;

			if (ToolbarOpacity == "80")
				Opacity =  (Double) 0.80;

			if (ToolbarOpacity == "70")
				Opacity =  (Double) 0.70;

			if (ToolbarOpacity == "60")
				Opacity =  (Double) 0.60;

			if (ToolbarOpacity == "50")
				Opacity =  (Double) 0.50;

			Refresh();
		}

		/// <summary>
		/// Applies one color theme to the bar, grip and panels, choosing the grip icon from
		/// Grip_Images by index; SUNBURST reuses the red grip at index 0 and the fallback branch
		/// uses index 2.
		/// </summary>
		private void SetToolbarColors()
		{
			// The color scheme is refreshed first so each branch starts from the scheme's current
			// state before overriding individual colors.
			MenubarBar.ColorScheme.Refresh();

			if (ToolbarColor == "RED")
			{
				MenubarGripPanel.Style.BackgroundImage = Grip_Images.Images[0];

                // The red branch sets each bar color explicitly instead of choosing a predefined
                // scheme, and the grip and bar panel share the same gradient.
                MenubarBar.ColorScheme.DockSiteBackColor = Color.FromArgb(245,158,158);
                MenubarBar.ColorScheme.DockSiteBackColor2 = Color.FromArgb(250,195,195);
                MenubarBar.ColorScheme.DockSiteBackColorGradientAngle = 0;
                MenubarBar.ColorScheme.ItemSeparator = Color.FromArgb(203,105,105);
                MenubarBar.ColorScheme.ItemExpandedBackground = Color.FromArgb(252,218,218);
                MenubarBar.ColorScheme.ItemExpandedBackground2 = Color.FromArgb(233,154,154);
                MenubarBar.ColorScheme.MenuBackground = Color.FromArgb(246,246,246);
                MenubarBar.ColorScheme.MenuSide = Color.FromArgb(255,227,227);
                MenubarBar.ColorScheme.MenuSide2 = Color.FromArgb(228,139,139);
                MenubarBar.ColorScheme.ItemExpandedBorder = Color.FromArgb(151,0,0);
                MenubarBar.ColorScheme.MenuBorder = Color.FromArgb(151,0,0);
                MenubarBar.ColorScheme.ItemHotBorder = Color.FromArgb(128,0,0);
                MenubarBar.ColorScheme.ItemPressedBorder = Color.FromArgb(128,0,0);

                MenubarBarPanel.Style.BackColor1.Color = Color.FromArgb(208,81,81);
                MenubarBarPanel.Style.BackColor2.Color = Color.FromArgb(155,11,11);
                MenubarGripPanel.Style.BackColor1.Color = Color.FromArgb(208,81,81);
                MenubarGripPanel.Style.BackColor2.Color = Color.FromArgb(155,11,11);
                MenubarGripPanel.Style.BorderColor.Color = Color.FromArgb(151,0,0);
                MenubarBackPanel.Style.BorderColor.Color = Color.FromArgb(151,0,0);
			}
			else if (ToolbarColor == "GREEN")
			{
				MenubarGripPanel.Style.BackgroundImage = Grip_Images.Images[1];

				MenubarBar.ColorScheme.DockSiteBackColor = Color.FromArgb(217,217,167);
				MenubarBar.ColorScheme.DockSiteBackColor2 = Color.FromArgb(242,240,227);
				MenubarBar.ColorScheme.DockSiteBackColorGradientAngle = 0;
                // GREEN, SILVER and the blue fallback set a few dock-site colors and then select a
                // predefined DotNetBar scheme for the rest.
                MenubarBar.ColorScheme.PredefinedColorScheme = ePredefinedColorScheme.OliveGreen2003;

                MenubarBarPanel.Style.BackColor1.Color = Color.FromArgb(111,206,79);
                MenubarBarPanel.Style.BackColor2.Color = Color.FromArgb(50,156,14);
                MenubarGripPanel.Style.BackColor1.Color = Color.FromArgb(111,206,79);
                MenubarGripPanel.Style.BackColor2.Color = Color.FromArgb(50,156,14);
                MenubarGripPanel.Style.BorderColor.Color = Color.FromArgb(0,128,0);
                MenubarBackPanel.Style.BorderColor.Color = Color.FromArgb(0,128,0);
			}
			else if (ToolbarColor == "SILVER")
			{
				MenubarGripPanel.Style.BackgroundImage = Grip_Images.Images[3];

				MenubarBar.ColorScheme.DockSiteBackColor = Color.FromArgb(215, 215, 229);
				MenubarBar.ColorScheme.DockSiteBackColor2 = Color.FromArgb(243, 243, 247);
				MenubarBar.ColorScheme.DockSiteBackColorGradientAngle = 0;
                MenubarBar.ColorScheme.PredefinedColorScheme = ePredefinedColorScheme.Silver2003;

				MenubarBarPanel.Style.BackColor1.Color = Color.FromArgb(132,141,157);
                MenubarBarPanel.Style.BackColor2.Color = Color.FromArgb(80,82,86);
				MenubarGripPanel.Style.BackColor1.Color = Color.FromArgb(132,141,157);
                MenubarGripPanel.Style.BackColor2.Color = Color.FromArgb(80,82,86);
				MenubarGripPanel.Style.BorderColor.Color = Color.FromArgb(61,72,101);
				MenubarBackPanel.Style.BorderColor.Color = Color.FromArgb(61,72,101);
			}
            else if (ToolbarColor == "GOLD") 
            {
                MenubarGripPanel.Style.BackgroundImage = Grip_Images.Images[6];

                MenubarBar.ColorScheme.DockSiteBackColor = Color.FromArgb(221, 189, 60);
                MenubarBar.ColorScheme.DockSiteBackColor2 = Color.FromArgb(255,239,97);
                // GOLD is the only branch that sets a gradient angle of 1; the others use 0.
                MenubarBar.ColorScheme.DockSiteBackColorGradientAngle = 1;

                MenubarBar.ColorScheme.ItemSeparator = Color.FromArgb(255,215,0);
                MenubarBar.ColorScheme.ItemExpandedBackground = Color.FromArgb(255,249,168);
                MenubarBar.ColorScheme.ItemExpandedBackground2 = Color.FromArgb(255,251,79);
                MenubarBar.ColorScheme.MenuBackground = Color.FromArgb(246,246,246);
                MenubarBar.ColorScheme.MenuSide = Color.FromArgb(255,239,97);
                MenubarBar.ColorScheme.MenuSide2 = Color.FromArgb(196,163,34);
                MenubarBar.ColorScheme.ItemExpandedBorder = Color.FromArgb(176,150,0);
                MenubarBar.ColorScheme.MenuBorder = Color.FromArgb(176,150,0);
                MenubarBar.ColorScheme.ItemHotBorder = Color.FromArgb(176,150,0);
                MenubarBar.ColorScheme.ItemPressedBorder = Color.FromArgb(176,150,0);

                MenubarBarPanel.Style.BackColor1.Color = Color.FromArgb(255,215,0);
                MenubarBarPanel.Style.BackColor2.Color = Color.FromArgb(202,172,0);
                MenubarGripPanel.Style.BackColor1.Color = Color.FromArgb(255,215,0);
                MenubarGripPanel.Style.BackColor2.Color = Color.FromArgb(159,136,0);
                MenubarGripPanel.Style.BorderColor.Color = Color.FromArgb(202,172,0);
                MenubarBackPanel.Style.BorderColor.Color = Color.FromArgb(202,172,0);
            }
            else if (ToolbarColor == "ORANGE") 
            {
                MenubarGripPanel.Style.BackgroundImage = Grip_Images.Images[4];

                MenubarBar.ColorScheme.DockSiteBackColor = Color.FromArgb(255,206,107);
                MenubarBar.ColorScheme.DockSiteBackColor2 = Color.FromArgb(255,204,108);
                MenubarBar.ColorScheme.DockSiteBackColorGradientAngle = 0;

                MenubarBar.ColorScheme.ItemSeparator = Color.FromArgb(255,141,28);
                MenubarBar.ColorScheme.ItemExpandedBackground = Color.FromArgb(255,220,185);
                MenubarBar.ColorScheme.ItemExpandedBackground2 = Color.FromArgb(255,206,107);
                MenubarBar.ColorScheme.MenuBackground = Color.FromArgb(246,246,246);
                MenubarBar.ColorScheme.MenuSide = Color.FromArgb(255,220,185);
                MenubarBar.ColorScheme.MenuSide2 = Color.FromArgb(255,206,107);
                MenubarBar.ColorScheme.ItemExpandedBorder = Color.FromArgb(255,128,0);
                MenubarBar.ColorScheme.MenuBorder = Color.FromArgb(255,128,0);
                MenubarBar.ColorScheme.ItemHotBorder = Color.FromArgb(255,128,0);
                MenubarBar.ColorScheme.ItemPressedBorder = Color.FromArgb(255,128,0);

                MenubarBarPanel.Style.BackColor1.Color = Color.FromArgb(255,141,28);
                MenubarBarPanel.Style.BackColor2.Color = Color.FromArgb(255,128,0);
                MenubarGripPanel.Style.BackColor1.Color = Color.FromArgb(255,190,55);
                MenubarGripPanel.Style.BackColor2.Color = Color.FromArgb(255,128,0);
                MenubarGripPanel.Style.BorderColor.Color = Color.FromArgb(255,128,0);
                MenubarBackPanel.Style.BorderColor.Color = Color.FromArgb(255,128,0);
            }
            else if (ToolbarColor == "PURPLE") 
            {
                MenubarGripPanel.Style.BackgroundImage = Grip_Images.Images[5];

                MenubarBar.ColorScheme.DockSiteBackColor = Color.FromArgb(255,128,255);
                MenubarBar.ColorScheme.DockSiteBackColor2 = Color.FromArgb(255,185,255);
                MenubarBar.ColorScheme.DockSiteBackColorGradientAngle = 0;

                MenubarBar.ColorScheme.ItemSeparator = Color.FromArgb(255,13,255);
                MenubarBar.ColorScheme.ItemExpandedBackground = Color.FromArgb(255,185,255);
                MenubarBar.ColorScheme.ItemExpandedBackground2 = Color.FromArgb(255,128,255);
                MenubarBar.ColorScheme.MenuBackground = Color.FromArgb(246,246,246);
                MenubarBar.ColorScheme.MenuSide = Color.FromArgb(255,213,255);
                MenubarBar.ColorScheme.MenuSide2 = Color.FromArgb(255,185,255);
                MenubarBar.ColorScheme.ItemExpandedBorder = Color.FromArgb(198,0,198);
                MenubarBar.ColorScheme.MenuBorder = Color.FromArgb(198,0,198);
                MenubarBar.ColorScheme.ItemHotBorder = Color.FromArgb(198,0,198);
                MenubarBar.ColorScheme.ItemPressedBorder = Color.FromArgb(198,0,198);

                MenubarBarPanel.Style.BackColor1.Color = Color.FromArgb(255,13,255);
                MenubarBarPanel.Style.BackColor2.Color = Color.FromArgb(198,0,198);
                MenubarGripPanel.Style.BackColor1.Color = Color.FromArgb(255,13,255);
                MenubarGripPanel.Style.BackColor2.Color = Color.FromArgb(198,0,198);
                MenubarGripPanel.Style.BorderColor.Color = Color.FromArgb(198,0,198);
                MenubarBackPanel.Style.BorderColor.Color = Color.FromArgb(198,0,198);
            }
            else if (ToolbarColor == "SUNBURST") 
            {
                // SUNBURST has no grip icon of its own and takes the red one at index 0.
                MenubarGripPanel.Style.BackgroundImage = Grip_Images.Images[0];

                MenubarBar.ColorScheme.DockSiteBackColor = Color.FromArgb(255,138,138);
                MenubarBar.ColorScheme.DockSiteBackColor2 = Color.FromArgb(255,167,79);
                MenubarBar.ColorScheme.DockSiteBackColorGradientAngle = 0;

                MenubarBar.ColorScheme.ItemSeparator = Color.FromArgb(255,0,0);
                MenubarBar.ColorScheme.ItemExpandedBackground = Color.FromArgb(255,164,164);
                MenubarBar.ColorScheme.ItemExpandedBackground2 = Color.FromArgb(255,204,108);
                MenubarBar.ColorScheme.MenuBackground = Color.FromArgb(246,246,246);
                MenubarBar.ColorScheme.MenuSide = Color.FromArgb(255,164,164);
                MenubarBar.ColorScheme.MenuSide2 = Color.FromArgb(255,204,108);
                MenubarBar.ColorScheme.ItemExpandedBorder = Color.FromArgb(255,0,0);
                MenubarBar.ColorScheme.MenuBorder = Color.FromArgb(255,0,0);
                MenubarBar.ColorScheme.ItemHotBorder = Color.FromArgb(255,0,0);
                MenubarBar.ColorScheme.ItemPressedBorder = Color.FromArgb(255,0,0);

                MenubarBarPanel.Style.BackColor1.Color = Color.FromArgb(255,128,0);
                MenubarBarPanel.Style.BackColor2.Color = Color.FromArgb(255,0,0);
                MenubarGripPanel.Style.BackColor1.Color = Color.FromArgb(255,128,0);
                MenubarGripPanel.Style.BackColor2.Color = Color.FromArgb(215,0,0);
                MenubarGripPanel.Style.BorderColor.Color = Color.FromArgb(255,0,0);
                MenubarBackPanel.Style.BorderColor.Color = Color.FromArgb(255,0,0);
            }
            else 
			{
				// Reached for "BLUE", an empty string or any unrecognised value, so the toolbar is
				// always themed.
				MenubarGripPanel.Style.BackgroundImage = Grip_Images.Images[2];

				MenubarBar.ColorScheme.DockSiteBackColor = Color.FromArgb(158, 190, 245);
				MenubarBar.ColorScheme.DockSiteBackColor2 = Color.FromArgb(195, 218, 249);
				MenubarBar.ColorScheme.DockSiteBackColorGradientAngle = 0;
				MenubarBar.ColorScheme.PredefinedColorScheme = ePredefinedColorScheme.Blue2003;

                MenubarBarPanel.Style.BackColor1.Color = Color.FromArgb(89,135,214);
                MenubarBarPanel.Style.BackColor2.Color = Color.FromArgb(3,56,148);
                MenubarGripPanel.Style.BackColor1.Color = Color.FromArgb(89,135,214);
                MenubarGripPanel.Style.BackColor2.Color = Color.FromArgb(3,56,148);
                MenubarGripPanel.Style.BorderColor.Color = Color.FromArgb(0,45,150);
                MenubarBackPanel.Style.BorderColor.Color = Color.FromArgb(0,45,150);
			}

			Refresh();
		}

		/// <summary>
		/// Builds the whole bar from the settings and returns true only if at least one item
		/// loaded; it must run after ToolbarItems, ToolbarSearch, ToolbarColor, ToolbarOpacity and
		/// the location fields are set, because it reads all of them.
		/// </summary>
		internal bool LoadToolbar()
		{
//KLUDGE to workaround redraw bug in Bradelio UI - not sure why it works
			MenubarBar.Items.Clear();
			// A new list is created on every load, so paths from an earlier load are never kept.
			FoundFilePaths = new ArrayList();
//KLUDGE
			Location = new Point(-1000, -1000);
			// The window is shown off-screen before items are added so the bar can measure item
			// sizes while the user sees nothing.
			Show();

			// Both counters restart so item counts and generated names begin at 1 for this load.
			BarItemsCount = 0;
			ProgressCounter = 0;

			// Theme and opacity are applied before items are added, and they also take effect when
			// the load later returns false.
			SetToolbarColors();
			SetToolbarOpacity();

			try
			{
				// App.BRADELIO_UI_DIR may hold several directories separated by semicolons; they
				// are tried in order and the first one whose file loads wins.
				string[] arrBRADELIO_UI_DIRS	= App.BRADELIO_UI_DIR.Split(';');
				string[] arrToolbarItems		= ToolbarItems.Split(';');
                string[] arrSearch			    = ToolbarSearch.Split(';');
				string filepath = "";
				string search_type = "";

				MenuItems = new ArrayList();
				MenuCounter = 0;
				// For each requested name, every UI directory is tried; a failed append does not
				// stop the loop, so the next directory can still supply the item.
				foreach (string barItem in arrToolbarItems)
				{
					// Empty entries, such as from a trailing ";" in ToolbarItems, are skipped.
					if (barItem.Length <= 0) continue;

					string tmpBarItem = barItem;
					bool begin_group = false;
					// "|Draw" becomes item name "Draw" with begin_group true, which puts a divider
					// before it on the bar.
					if (barItem.StartsWith("|"))
					{
						tmpBarItem = barItem.Substring(1);
						begin_group = true;
					}
					// filepath and search_type keep their last values across directories; a
					// non-empty filepath after the search means a match was found in this
					// directory.
					foreach (string current_dir in arrBRADELIO_UI_DIRS)
					{
						if (current_dir.Length <= 0) continue;

                        if (arrSearch.Length > 0 && arrSearch.Length > 0)
						{
							// Within each search subfolder a menu file is preferred over a button
							// file of the same name, and the first subfolder with a match ends the
							// subfolder search.
							foreach (string current_subdir in arrSearch)
							{
								search_type = "Menu";
                                filepath = FileSystemHelper.FindFile(current_dir + "/UI.Menus/" + current_subdir, tmpBarItem + ".xml");
								if (filepath.Length > 0)
									break;
								search_type = "Button";
                                filepath = FileSystemHelper.FindFile(current_dir + "/UI.Buttons/" + current_subdir, tmpBarItem + ".xml");
								if (filepath.Length > 0)
									break;
							}
						}
						else
						{
							search_type = "Menu";
                            filepath = FileSystemHelper.FindFile(current_dir + "/UI.Menus", tmpBarItem + ".xml");
							if (filepath.Length > 0)
								break;
							search_type = "Button";
                            filepath = FileSystemHelper.FindFile(current_dir + "/UI.Buttons", tmpBarItem + ".xml");
							if (filepath.Length > 0)
								break;
						}

						// A match is normalised and appended as a menu or as a button according to
						// which folder it was found in.
						if (filepath.Length > 1)
						{
							filepath = filepath.Replace("\\", "/");
							// Doubled slashes are collapsed everywhere except at the first
							// character, giving "C:/ui/Menus/a.xml" while a path that starts with
							// "//" keeps its leading pair.
							filepath = filepath.Substring(0,1) + filepath.Substring(1).Replace("//", "/");
							// Each match gets a new item number and restarts the per-item menu
							// entry count before its file is parsed.
							MenuCounter++;
							MenuItemCounter = 0;
							if (search_type == "Menu")
							{
								if (AppendToolbarMenu(current_dir, tmpBarItem, filepath, begin_group))
								{
									// Only successfully appended files are recorded and counted,
									// and the break stops searching further directories for this
									// name.
									FoundFilePaths.Add(filepath);
									BarItemsCount++;
									break;
								}
							}
							else if (search_type == "Button")
							{
								if (AppendToolbarButton(current_dir, tmpBarItem, filepath, begin_group))
								{
									FoundFilePaths.Add(filepath);
									BarItemsCount++;
									break;
								}
							}
						}
					}
				}
			}
			catch (System.Exception ex)
			{
                // An exception ends the whole scan, but items added before it stay on the bar and
                // still count toward the result.
                MessageBox.Show("Error while loading Toolbar:\n\n" + ex.Message);
			}

			//Open only if there are items to display
			if (BarItemsCount <= 0)
				return false;

            // The size computed by SetSize during the appends is saved so activation can restore
            // it.
            ToolbarSize = Size;

			// The native window handle is sent as text, so the form must already have a handle,
			// which the earlier Show call guarantees.
			App.SendMessage("SetAppWindowOwned:" + Handle.ToString());
            if (ToolbarAnchor.ToUpper() != "NONE") App.SendMessage("AddPinnedWindow:" + Handle.ToString() + "," + ToolbarAnchor);
			// Positioning happens last, after the final size is known, so the anchor offsets apply
			// to the real toolbar dimensions.
			SetAnchoredLocation(ToolbarAnchor, ToolbarX, ToolbarY);

			Invalidate();
			Refresh();

			return true;
		}

		/// <summary>
		/// Loads a menu XML file whose root element must be Menu, wraps it in a BarItemStruct,
		/// builds its drop-down and adds it to the bar; any exception shows a message and returns
		/// false so LoadToolbar can try the next directory.
		/// </summary>
		private bool AppendToolbarMenu(string search_folder, string item_name, string menu_filepath, bool begin_group)
		{
			// ItemNumber takes MenuCounter, which LoadToolbar has already incremented for this
			// match.
			BarItemStruct barItemStruct  = new BarItemStruct();
			barItemStruct.ItemNumber = MenuCounter;
			try
			{
				barItemStruct.Doc			= new XmlDocument();
				barItemStruct.Doc.Load(menu_filepath);
				barItemStruct.DocFilePath	= menu_filepath;
				// DocRootNode is null when the document's root element is not Menu.
				barItemStruct.DocRootNode	= barItemStruct.Doc.SelectSingleNode("/Menu");
				DirectoryInfo di			= new DirectoryInfo(menu_filepath);
                barItemStruct.UIFolderPath = search_folder.Replace("\\", "/");

				++ProgressCounter;
                // The item starts with the requested name as its text; LoadToolbarMenu may replace
                // it with the file's display attribute.
                ButtonItem bar_item = new ButtonItem("buttonItem" + ProgressCounter.ToString().Trim(), item_name);
                bar_item.BeginGroup = begin_group;
                bar_item.ShowSubItems = true;
                bar_item.AutoExpand = true;
                // Every time this menu opens, menu_PopupOpen refreshes the shortcut text of its
                // entries.
                bar_item.PopupOpen += new DotNetBarManager.PopupOpenEventHandler(menu_PopupOpen);
                bar_item.Tag = barItemStruct;

                // The Tag must hold the BarItemStruct before LoadToolbarMenu runs, because it
                // reads the document back from the Tag.
                LoadToolbarMenu(bar_item);
                AppendToolbarItem(bar_item);
			}
			catch (System.Exception ex)
			{
				System.Windows.Forms.MessageBox.Show("Error trying to append menu:\n\n" + ex.Message);
				return false;
			}

			return true;
		}

        /// <summary>
        /// Loads a button XML file whose root element must be Button and adds a single clickable
        /// bar item; returns false and shows a message on any exception.
        /// </summary>
        private bool AppendToolbarButton(string search_folder, string item_name, string button_filepath, bool begin_group)
        {
            ButtonItemStruct buttonItemStruct = new ButtonItemStruct();
            buttonItemStruct.BarItem = new BarItemStruct();
            buttonItemStruct.BarItem.ItemNumber = MenuCounter;
			try
			{
				buttonItemStruct.BarItem.Doc			= new XmlDocument();
				buttonItemStruct.BarItem.DocFilePath	= button_filepath;
				buttonItemStruct.BarItem.Doc.Load(button_filepath);
				// A root other than Button leaves DocRootNode null, and LoadToolbarButton then
				// returns before attaching a click handler.
				buttonItemStruct.BarItem.DocRootNode	= buttonItemStruct.BarItem.Doc.SelectSingleNode("/Button");
				DirectoryInfo di						= new DirectoryInfo(button_filepath);
                buttonItemStruct.BarItem.UIFolderPath = search_folder.Replace("\\", "/");

				++ProgressCounter;
                // Buttons have no drop-down, so ShowSubItems and AutoExpand are turned off.
                ButtonItem bar_item = new ButtonItem("buttonItem" + ProgressCounter.ToString().Trim(), item_name);
                bar_item.BeginGroup = begin_group;
                bar_item.ShowSubItems = false;
                bar_item.AutoExpand = false;
                bar_item.MouseEnter += new EventHandler(bar_item_MouseEnter);
                bar_item.Tag = buttonItemStruct;
                // The text is set to the file name without extension, e.g. "Line" for
                // ".../Line.xml"; LoadToolbarButton reads it as the button's UI path before it may
                // blank the text.
                bar_item.Text = Path.GetFileNameWithoutExtension(button_filepath);

                // LoadToolbarButton expects the Tag to already hold the ButtonItemStruct with its
                // loaded document.
                LoadToolbarButton(bar_item);
                AppendToolbarItem(bar_item);
			}
			catch (System.Exception ex)
			{
				System.Windows.Forms.MessageBox.Show("Error trying to append button:\n\n" + ex.Message);
                return false;
			}

			return true;
		}

		/// <summary>
		/// Adds one item to the bar, widens the bar to fit all items, then resizes the window
		/// through SetSize.
		/// </summary>
		private void AppendToolbarItem(ButtonItem bar_item)
		{
			try
			{
				// Layout and size are recalculated first so each item's Size reflects its current
				// text and image before the widths are summed.
				MenubarBar.Items.Add(bar_item);
                MenubarBar.RecalcLayout();
                MenubarBar.RecalcSize();

				// Width is the sum of item widths plus 3 for each group start plus 1; items 40 and
				// 55 wide with the second starting a group give 40 + 55 + 3 + 1 = 99.
				int width = 0;
				foreach (ButtonItem item in MenubarBar.Items)
				{
					width += item.Size.Width;

					if (item.BeginGroup == true)
						width += 3;
				}
				width += 1;
				MenubarBar.Width = width;
                MenubarBar.RecalcLayout();
			}
			catch (System.Exception ex)
			{
				// A failure while adding or measuring shows a message, but SetSize still runs with
				// whatever width the bar has.
				System.Windows.Forms.MessageBox.Show("Error trying to append menu:\n\n" + ex.Message);
			}

			SetSize();
		}

        /// <summary>
        /// Rebuilds a bar item's drop-down from the BarItemStruct in its Tag, applying display text
        /// and tooltip from the Menu root and validating the document before loading entries.
        /// </summary>
        internal void LoadToolbarMenu(ButtonItem bar_item)
		{
			// LoadMenuItems reads CurrentBarItem rather than a parameter, so it must be set before
			// the recursive load starts.
			CurrentBarItem = bar_item;
			// Existing entries are cleared first so a repeated call rebuilds the menu instead of
			// appending duplicates.
			bar_item.SubItems.Clear();

			BarItemStruct barItemStruct = (BarItemStruct) bar_item.Tag;
			XmlNode menuNode = barItemStruct.DocRootNode;

			// A non-empty display attribute replaces the item name, after
			// App.ExpandConfigExpression has processed it.
			string display = XmlHelper.GetAttributeValue(menuNode, "display");
			if (display.Length > 0)
			{
				display = App.ExpandConfigExpression(display);
				bar_item.Text = display;
			}

			// The tooltip is always replaced, so a missing attribute yields whatever
			// ExpandConfigExpression returns for its value.
			string tooltip = XmlHelper.GetAttributeValue(menuNode, "tooltip");
			tooltip = App.ExpandConfigExpression(tooltip);
			bar_item.Tooltip = tooltip ;

  			// A document that fails App.Licensing.ValidateXmlDocument loads no entries; the item
  			// instead shows "(error)" and one explanatory sub-item.
  			if (App.Licensing.ValidateXmlDocument(barItemStruct.Doc, "/Menu"))
  			{
	  			LoadMenuItems(bar_item, menuNode);
  			}
  			else
  			{
  				ButtonItem error_item = new ButtonItem();
  				error_item.Text = "Error - Invalid menu file.  Menu not loaded.";
  				error_item.Image = null;
  				error_item.ImageIndex = -1;
  				error_item.PopupAnimation = ePopupAnimation.ManagerControlled;
  				bar_item.Text += " (error)";
  				bar_item.Tooltip = error_item.Text;
  				bar_item.SubItems.Add(error_item);
  			}
		}

		/// <summary>
		/// Adds a ButtonItem for each MenuItem or SubMenu child of the node's MenuItems element,
		/// recursing into submenus, and records a MenuItemStruct for each in MenuItems.
		/// </summary>
		private void LoadMenuItems(ButtonItem parent_menu_item, XmlNode parent_menu_node)
		{
			try
			{
                // The cast fails, and loading stops, when CurrentBarItem is null or its Tag does
                // not hold a BarItemStruct, such as under a toolbar button.
                BarItemStruct barItemStruct = (BarItemStruct)CurrentBarItem.Tag;
			}
			catch
			{
				return;
			}

			// The parent is forced to show sub-items, which also applies to submenu items reached
			// through recursion.
			parent_menu_item.ShowSubItems = true;
			// A Separator element sets this flag and the next entry starts a group; several
			// separators in a row give one divider, and a trailing separator has no effect.
			bool PrecedingSeparatorFlag = false;


			// Entries must sit inside a MenuItems child; a node without one produces an empty
			// menu.
			XmlNode menu_items = parent_menu_node.SelectSingleNode("./MenuItems");
			if (menu_items == null)
			{
				return;
			}

			foreach (XmlNode menuNode in menu_items.ChildNodes)
			{
				string nodeName = menuNode.Name;
				// Element names are compared trimmed and upper-cased, so "menuitem" and "MenuItem"
				// both match; other nodes, including XML comments, are ignored.
				nodeName = nodeName.Trim().ToUpper();

				if (nodeName == "SEPARATOR")
				{
					PrecedingSeparatorFlag = true;
				}
				else if (nodeName == "MENUITEM" || nodeName == "SUBMENU")
				{

					string displayString = XmlHelper.GetAttributeValue(menuNode, "display");
					displayString = displayString.Trim();
					displayString = App.ExpandConfigExpression(displayString);

					string imageSource = XmlHelper.GetAttributeValue(menuNode, "image_source");
					imageSource = imageSource.Trim();

					string imageFile = XmlHelper.GetAttributeValue(menuNode, "image");
					imageFile = imageFile.Trim();

					string shortcut = XmlHelper.GetAttributeValue(menuNode, "shortcut");
					shortcut        = shortcut.Trim();

					string shortcutDisplay = shortcut;
					if (nodeName == "MENUITEM")
					{
						// A MenuItem without a tooltip attribute gets an empty one added to the
						// in-memory document, so the attribute exists for later readers of the
						// node.
						XmlAttribute tooltipAttr = null;
						try
						{
							tooltipAttr = menuNode.Attributes["tooltip"];
						}
						catch
						{}

						if (tooltipAttr == null)
						{
							XmlHelper.AppendAttribute(menuNode, "tooltip", "");
						}
					}

					string tooltip = XmlHelper.GetAttributeValue(menuNode, "tooltip");
					tooltip = tooltip.Trim();
					tooltip = App.ExpandConfigExpression(tooltip);



					string command			 = "";
					string commandDisplay    = "";
					string imageCommand		 = "";
					bool   toolsettings	     = false;
					// The command node is "./Commands/UstnCommand" under MicroStation,
					// "./Commands/AcadCommand" under AutoCAD, and "./Commands" itself otherwise.
					string commandNodePath	 = "./Commands";
					if (App.IsMicroStation)
					{
						commandNodePath 	+= "/UstnCommand";
					}
					else if (App.IsAutocad)
					{
						commandNodePath 	+= "/AcadCommand";
					}
					// With no matching command node, command, commandDisplay and imageCommand all
					// stay empty.
					XmlNode commandNode		 = menuNode.SelectSingleNode(commandNodePath);
					if (commandNode != null)
					{
						commandDisplay = XmlHelper.GetAttributeValue(commandNode, "command");
						command = commandDisplay;
						imageCommand = XmlHelper.GetAttributeValue(commandNode, "image_command");

						if (App.IsMicroStation)
						{
							// The toolsettings flag is read only under MicroStation and defaults
							// to false when absent.
							toolsettings = XmlHelper.GetAttributeValueAsBool(commandNode, "toolsettings", false);
							if (toolsettings == true)
							{
								// The sent command is wrapped as "DMSG CLOSEDIALOG -79;" + command
								// + ";DIALOG TOOLSETTINGS", while CommandXml keeps the unwrapped
								// form for status messages.
								command = "DMSG CLOSEDIALOG -79;" + command + ";DIALOG TOOLSETTINGS";
							}
						}
					}

					ButtonItem new_item = new ButtonItem();
					new_item.Text = displayString;
					new_item.Tooltip = tooltip;
					new_item.Click += new EventHandler(menuItem_Click);
					new_item.MouseEnter += new EventHandler(menuItem_MouseEnter);
					new_item.MouseMove += new MouseEventHandler(menuItem_MouseMove);

					new_item.Image = null;
					new_item.ImageIndex = -1;
					new_item.PopupAnimation = ePopupAnimation.ManagerControlled;

					// An empty image_source looks in Images_Folder, the two bracketed names choose
					// their own image lists, and any other source leaves no image; lookup
					// exceptions are ignored.
					if (imageFile.Length > 0)
					{
						try
						{
							if (imageSource == "")
							{
								new_item.Image = App.Images.Images_Folder.Images[imageFile];
							}
							if (imageSource == "[Bradelio_Images_01]")
							{
								new_item.Image = App.Images.Bradelio_Images_01.Images[imageFile];
							}
							if (imageSource == "[Bradelio_Images_02]")
							{
								new_item.Image = App.Images.Bradelio_Images_02.Images[imageFile];
							}
						}
						catch
						{}
					}

					// An item with an image command but no image gets the first default image, so
					// the left strip that menuItem_Click treats as the image area shows an icon.
					if (new_item.Image == null && imageCommand.Length > 0)
					{
						new_item.Image = App.Images.Default_Images.Images[0];
					}
					MenuItemCounter++;

					// The shortcut text is set only when shortcuts are shown now; menu_PopupOpen
					// sets or clears it again each time the menu opens.
					if (App.ShowShortcuts == true) new_item.AlternateShortCutText = shortcutDisplay;


					// This struct becomes the item's Tag and is read by menuItem_Click and
					// menuItem_MouseMove, so its Command, CommandXml and ImageCommand must be
					// filled in before the item is used.
					MenuItemStruct menuItemStruct	 = new MenuItemStruct();
					menuItemStruct.ID				 = "";
					menuItemStruct.BarItem			 = CurrentBarItem;
					menuItemStruct.form				 = this;
					menuItemStruct.MenuItemNode	 	 = menuNode;
					menuItemStruct.CommandNode		 = commandNode;
					menuItemStruct.Type				 = nodeName;
					menuItemStruct.Display			 = displayString;
					menuItemStruct.Image			 = imageFile;
					menuItemStruct.Shortcut			 = shortcutDisplay;
					menuItemStruct.ShortcutXml		 = shortcut;
					menuItemStruct.Tooltip			 = tooltip;
					menuItemStruct.Command			 = command;
					menuItemStruct.CommandXml		 = commandDisplay;
					menuItemStruct.ImageCommand		 = imageCommand;
					menuItemStruct.Toolsettings		 = toolsettings.ToString().Trim();
					// The UI path joins the display attributes up the XML tree and is the key
					// passed to App.UpdateClickCount.
					menuItemStruct.UIPath			 = BuildUIPath(menuItemStruct.MenuItemNode);
					MenuItems.Add(menuItemStruct);
					new_item.Tag = menuItemStruct;

					// The group flag is applied before adding to the parent and cleared after, so
					// it affects only the next entry.
					new_item.BeginGroup = PrecedingSeparatorFlag;

					parent_menu_item.SubItems.Add(new_item);

					// A submenu gets its own popup handler and is filled from its own MenuItems
					// child in a depth-first recursion.
					if (nodeName.ToUpper() == "SUBMENU")
					{
						new_item.PopupOpen += new DotNetBarManager.PopupOpenEventHandler(menu_PopupOpen);
						LoadMenuItems(new_item, menuItemStruct.MenuItemNode);
					}

					PrecedingSeparatorFlag = false;
				}
            }
		}

        /// <summary>
        /// Joins display attributes from the item up to the root with "::"; Menu "Draw", SubMenu
        /// "Lines" and MenuItem "Arc" give "Draw::Lines::Arc", using the raw attributes without
        /// expansion.
        /// </summary>
        private string BuildUIPath(XmlNode menuItemNode)
        {
            XmlNode workingNode = menuItemNode;
            string menuPath = XmlHelper.GetAttributeValue(workingNode, "display");
            try
            {
                // Each step skips the intermediate MenuItems element by moving up two parents; it
                // stops when the result is null or when a missing parent throws into the empty
                // catch.
                while ((workingNode = workingNode.ParentNode.ParentNode) != null)
                {
                    menuPath = XmlHelper.GetAttributeValue(workingNode, "display") + "::" + menuPath;
                }
            }
            catch
            {}

            return menuPath;
        }

        /// <summary>
        /// Finishes a toolbar button from the Button root: image, tooltip with shortcut, licence
        /// check, and the platform command stored in a new MenuItemStruct.
        /// </summary>
        private void LoadToolbarButton(ButtonItem button_item)
		{
            // The file-name text is captured before the text may be cleared below, because it
            // becomes the button's UIPath.
            string button_path = button_item.Text;

            // Workaround for problem with MicroStation and the Ink fonts

            button_item.ImagePaddingHorizontal = 6;
            button_item.ImagePaddingVertical = 6;

			// The MenuItem struct is created before the null-root check, so even an invalid file
			// leaves a non-null MenuItem.
			ButtonItemStruct buttonItemStruct = (ButtonItemStruct) button_item.Tag;
            buttonItemStruct.MenuItem = new MenuItemStruct();

			if (buttonItemStruct.BarItem.DocRootNode == null) return;
			string imageSource = XmlHelper.GetAttributeValue(buttonItemStruct.BarItem.DocRootNode, "image_source");
			string imageFile   = XmlHelper.GetAttributeValue(buttonItemStruct.BarItem.DocRootNode, "image");
			string shortcut    = XmlHelper.GetAttributeValue(buttonItemStruct.BarItem.DocRootNode, "shortcut");
            string shortcut_display = shortcut;
			string tooltip	   = XmlHelper.GetAttributeValue(buttonItemStruct.BarItem.DocRootNode, "tooltip");
            button_item.Tooltip = tooltip;

			// A shortcut is appended to the tooltip in parentheses: tooltip "Line" with shortcut
			// "L" gives "Line (L)", and an empty tooltip gives "(L)".
			shortcut   = shortcut.Trim();
			if (shortcut != "")
			{
				tooltip = tooltip.Trim();
				if (tooltip != "")
				{
					tooltip = tooltip + " ";
				}
				tooltip    = tooltip + "(" + shortcut + ")";
                button_item.Tooltip = tooltip;
			}

			if (imageFile.Length > 0)
			{
				try
				{
					if (imageSource == "")
					{
						button_item.Image = App.Images.Images_Folder.Images[imageFile];
					}
					if (imageSource == "[Bradelio_Images_01]")
					{
						button_item.Image = App.Images.Bradelio_Images_01.Images[imageFile];
					}
					if (imageSource == "[Bradelio_Images_02]")
					{
						button_item.Image = App.Images.Bradelio_Images_02.Images[imageFile];
					}
				}
				catch
				{
				}
			}

			// When an image was found the text is blanked, so the button shows only its icon and
			// is measured at icon width.
			if (button_item.Image != null)
			{
				button_item.Text = "";
			}

			// Only a validated document gets a click handler; an invalid one keeps its tooltip
			// error text, adds no MenuItems entry and does nothing when clicked, though it still
			// appears on the bar.
			if (App.Licensing.ValidateXmlDocument(buttonItemStruct.BarItem.Doc, "/Button"))
			{
				button_item.MouseUp += new MouseEventHandler(button_MouseUp);
			}
			else
			{
				button_item.Tooltip = "Error - Invalid button file.  Button not loaded.";
				return;
			}



			string command				= "";
			string commandDisplay		= "";
			bool   toolsettings			= false;
			// The same platform-specific command lookup and toolsettings wrapping as in
			// LoadMenuItems, without an image command.
			string commandNodePath		= "./Commands";
			if (App.IsMicroStation)
			{
				commandNodePath 	   += "/UstnCommand";
			}
			else if (App.IsAutocad)
			{
				commandNodePath 	   += "/AcadCommand";
			}
			XmlNode commandNode = buttonItemStruct.BarItem.DocRootNode.SelectSingleNode(commandNodePath);
			if (commandNode != null)
			{
				commandDisplay = XmlHelper.GetAttributeValue(commandNode, "command");
				command = commandDisplay;

				if (App.IsMicroStation)
				{
					toolsettings = XmlHelper.GetAttributeValueAsBool(commandNode, "toolsettings", false);
					if (toolsettings == true)
					{
						command = "DMSG CLOSEDIALOG -79;" + command + ";DIALOG TOOLSETTINGS";
					}
				}
			}

			buttonItemStruct.MenuItem.Command		= command;
			buttonItemStruct.MenuItem.CommandXml   	= commandDisplay;
			buttonItemStruct.MenuItem.Toolsettings  = toolsettings.ToString().Trim();
			buttonItemStruct.MenuItem.Shortcut		= shortcut;
			// Shortcut holds the trimmed value and ShortcutXml the value as read from the
			// attribute.
			buttonItemStruct.MenuItem.ShortcutXml	= shortcut_display;
			buttonItemStruct.MenuItem.Tooltip		= tooltip;
			buttonItemStruct.MenuItem.UIPath		= button_path;
			MenuItemCounter++;
			MenuItems.Add(buttonItemStruct.MenuItem);

			// The Tag is assigned the struct again so it carries the MenuItem data filled in above
			// when button_MouseUp reads it.
			button_item.Tag = buttonItemStruct;
		}

		/// <summary>
		/// Sizes the window to the bar: width is bar width plus the 11-pixel grip plus 4, height is
		/// fixed at 21, so a 99-pixel bar gives a 114 x 21 window.
		/// </summary>
		private void SetSize()
		{
			int rightMargin = 11;
			int w = MenubarBar.Width + rightMargin + 4;
			int h = 21;

			// The current relative location is kept, so resizing does not move the window's
			// origin.
			Point location = App.GetRelativeLocation(this);

			SetDesktopBounds(location.X, location.Y, w , h);


			MenubarBackPanel.SetBounds(0,0, w, h);
			// The grip fills the left 11 pixels; the bar panel starts at x 11 with a 1-pixel inset
			// top and bottom, e.g. 102 x 19 for a 114 x 21 window.
			MenubarGripPanel.SetBounds(0, 0, rightMargin, h);
			MenubarBarPanel.SetBounds(rightMargin, 1, w - rightMargin - 1, h - 2);
			// The bar sits 2 pixels above its panel's top edge to line up with the 21-pixel
			// window.
			MenubarBar.Location = new Point(0, -2);

		}

		/// <summary>
		/// A right press opens the context menu at the click point of the control that raised the
		/// event; a left press arms a possible drag.
		/// </summary>
		private void MouseDownHandler(Object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Right)
			{
				contextMenu1.Show((Control) sender, new Point(e.X, e.Y));
			}
			else if (e.Button == MouseButtons.Left)
			{
				// A second left press while already armed is ignored, so the saved drag origin is
				// not overwritten mid-drag.
				if (LeftButtonDown) return;

				LeftButtonDown = true;
				FormDragging = false;
				FormDragged = false;
				// The origin is taken from the screen cursor position, not e.X/e.Y, because the
				// events come from several controls with different client coordinates.
				MouseDownPoint = new Point(Cursor.Position.X, Cursor.Position.Y);
				SavedFormLocation = Location;
			}
		}

		/// <summary>
		/// With the left button held after an armed press, moves the window by the cursor's travel;
		/// otherwise tries to open a ButtonItem sender's popup at the pointer.
		/// </summary>
		private void MouseMoveHandler(object sender, MouseEventArgs e)
		{
			if (LeftButtonDown && e.Button == MouseButtons.Left)
			{
				// The first move of a drag sets both drag flags and closes any open popups so
				// menus do not stay open while the window moves.
				if (FormDragging == false)
				{
					FormDragging = true;
					FormDragged = true;
					foreach (ButtonItem item in MenubarBar.Items)
					{
						item.ClosePopup();
					}

					// KLUDGE to move the toolbar into view
					// Move the form so the mouse is in the middle of title-bar-at the title-bar's edge closest
					// to mouse
					if (App.CadPlatform == "ustn07")
					{
						// With the window at X 100, width 200 and the cursor at 120, the cursor is
						// nearer the left edge (20 versus 180), so the new left edge is 114;
						// vertically the window is centred on the cursor.
						int tmpX = Cursor.Position.X;
						int tmpY = Cursor.Position.Y;
                        int delta_X = System.Math.Abs(Location.X - tmpX);
                        int delta_width = System.Math.Abs(tmpX - (Location.X + Width));
						if (delta_X < delta_width)
							tmpX = tmpX - 6;
						else
							tmpX = tmpX - Width + 2;
						tmpY = tmpY - Height / 2;
						Location = new Point(tmpX, tmpY);

						// The drag origin is reset after the jump so the following deltas start
						// from the new location.
						MouseDownPoint = new Point(Cursor.Position.X, Cursor.Position.Y);
						SavedFormLocation = Location;
                    }
                    // KLUDGE
				}


				// New position is the saved location plus cursor travel: saved (300, 50) and a
				// move from (400, 60) to (430, 55) give (330, 45).
				int x_delta = Cursor.Position.X - MouseDownPoint.X;
				int y_delta = Cursor.Position.Y - MouseDownPoint.Y;

				int x = SavedFormLocation.X + x_delta;
				int y = SavedFormLocation.Y + y_delta;

				App.SetAbsoluteLocation(this, x, y);
			}
			else
			{
                try
                {
					// Only a ButtonItem sender whose popup is hidden gets it opened at the
					// pointer; any other sender fails the cast and is ignored by the catch.
					ButtonItem bar_item = (ButtonItem) sender;
					if (bar_item.PopupControl.Visible == false)
					{
						bar_item.Popup(e.X, e.Y);
					}
                }
                catch
                {}
			}
		}

		/// <summary>
		/// A left release ends the drag; a release without dragging counts as a click and gives the
		/// window focus for later popups.
		/// </summary>
		private void MouseUpHandler(Object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				if (FormDragging == false)
				{
					HasFocus = true;
				}

				// FormDragged is deliberately left set here so button_MouseUp and PopupOpenHandler
				// can still tell that this press was a drag; the next press clears it.
				LeftButtonDown = false;
				FormDragging = false;
			}
		}

		/// <summary>
		/// Decides whether a top-level bar menu may open, cancelling it during or right after a
		/// drag or while the window does not have focus.
		/// </summary>
		private void PopupOpenHandler(Object sender, PopupOpenEventArgs e)
		{
			ButtonItem popupItem = (ButtonItem) sender;
			// Popups of nested submenus are always allowed; only items directly on the bar are
			// filtered.
			if (popupItem.IsOnMenuBar == false) return;

			if (Control.MouseButtons == MouseButtons.Left)
			{
				// A menu that would open while the window is being dragged is cancelled.
				if (FormDragging == true)
				{
					e.Cancel = true;
					return;
				}

				// Opening a bar menu with the left button also arms a drag, so moving the mouse
				// afterwards still drags the window.
				LeftButtonDown		= true;
				FormDragging		= false;
				FormDragged			= false;
				MouseDownPoint      = new Point(Cursor.Position.X, Cursor.Position.Y);
				SavedFormLocation   = Location;
			}
			else if (MouseButtons != MouseButtons.Left)
			{
				// Without the left button, for example when the menu opens on hover, the popup is
				// refused until the window has focus and when the last press was a drag.
				if (HasFocus == false)
				{
					e.Cancel = true;
					return;
				}

				if (FormDragged == true)
				{
					e.Cancel = true;
					return;
				}
            }
		}

		#region Event handlers

		/// <summary>
		/// These handlers forward events from the form, back panel, grip, bar panel and bar to the
		/// shared handlers so every part of the toolbar behaves alike.
		/// </summary>
		private void MenubarForm_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseDownHandler(sender, e);
		}

		private void MenubarForm_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseMoveHandler(sender, e);
		}

		private void MenubarForm_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseUpHandler(sender, e);
		}

		private void MenubarBackPanel_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseDownHandler(sender, e);
		}

		private void MenubarBackPanel_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseMoveHandler(sender, e);
		}

		private void MenubarBackPanel_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseUpHandler(sender, e);
		}

		private void MenubarBar_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseDownHandler(sender, e);
		}

		/// <summary>
		/// Moves over the bar itself are not forwarded, so they start no drag.
		/// </summary>
		private void MenubarBar_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		private void MenubarBar_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseUpHandler(sender, e);
		}

		private void MenubarBarPanel_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseDownHandler(sender, e);
		}

		private void MenubarBarPanel_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseMoveHandler(sender, e);
		}

		private void MenubarBarPanel_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseUpHandler(sender, e);
		}

		private void MenubarBar_PopupOpen(object sender, DevComponents.DotNetBar.PopupOpenEventArgs e)
		{
			PopupOpenHandler(sender, e);
		}

		private void MenubarGripPanel_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseDownHandler(sender, e);
		}

		private void MenubarGripPanel_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseMoveHandler(sender, e);
		}

		private void MenubarGripPanel_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			MouseUpHandler(sender, e);
		}

		/// <summary>
		/// The dialog is shown modeless and a new one is created on each click.
		/// </summary>
		private void CTX_ABOUT_Click(object sender, System.EventArgs e)
		{
			AboutDialog aboutDialog = new AboutDialog(App);
			aboutDialog.Show();
		}

		/// <summary>
		/// Settings are saved first and the CAD interface is then reloaded.
		/// </summary>
		private void CTX_SAVE_SETTINGS_Click(object sender, System.EventArgs e)
		{
			App.UserSettings.Save();
			App.ReloadCADInterface();
		}

		private void CTX_CHANGE_SCREEN_Click(object sender, System.EventArgs e)
		{
			App.ChangeScreen();
		}

		/// <summary>
		/// Hides command windows first when autohide is on, then sends the platform's unload keyin.
		/// </summary>
		private void CTX_EXIT_Click(object sender, System.EventArgs e)
		{
			if (App.UseAutohide)
			{
				App.HideAllCommandWindows();
			}

			// MicroStation receives an MDL unload command; any other platform receives the Lisp
			// arxunload form.
			if (App.IsMicroStation == true)
				App.SendAppKeyin("MDL UNLOAD BRADELIO.UI");
			else
				App.SendAppKeyin("(arxunload \"bradelio.ui.arx\")");
		}

		/// <summary>
		/// Expands an entry with sub-items at once; for a plain entry, focuses its parent and
		/// collapses a previously recorded sibling of the same parent.
		/// </summary>
		private void menuItem_MouseEnter(object sender, System.EventArgs e)
		{
			ButtonItem menuItem = (ButtonItem) sender;

			if (menuItem.SubItems.Count > 0)
			{
				menuItem.Expanded = true;
				return;
			}
			menuItem.Parent.Focus();
			if (PreviousButtonItem != null && PreviousButtonItem.Parent == menuItem.Parent)
			{
				(PreviousButtonItem).Expanded = false;
			}
		}

		/// <summary>
		/// Records the item being left so the next MouseEnter in the same menu can collapse it.
		/// </summary>
		private void menuItem_MouseLeave(object sender, System.EventArgs e)
		{
			PreviousButtonItem = (ButtonItem) sender;
		}

		/// <summary>
		/// Raises a click on a focused item with sub-items so its menu opens on hover.
		/// </summary>
		private void bar_item_MouseEnter(object sender, System.EventArgs e)
		{
			ButtonItem menuItem = (ButtonItem) sender;

            if (menuItem.Focused && menuItem.SubItems.Count > 0)
            {
                menuItem.RaiseClick();
            }
		}

		/// <summary>
		/// Activation marks the window focused and restores the size recorded at load.
		/// </summary>
		private void MenubarForm_Activated(object sender, System.EventArgs e)
		{
			HasFocus = true;
			Size = ToolbarSize;
		}

		private void MenubarForm_Deactivate(object sender, System.EventArgs e)
		{
			HasFocus = false;
		}

		/// <summary>
		/// Runs a menu entry: a click in the left 23 pixels of an entry with an image command sends
		/// that command instead, and only the main command updates the click count.
		/// </summary>
		private void menuItem_Click(object sender, System.EventArgs e)
		{
			// The bar is selected and drag state cleared before the command is sent.
			this.MenubarBar.Select();
			FormDragging = false;
			ButtonItem item = (ButtonItem) sender;
			MenuItemStruct menuItemStruct = (MenuItemStruct) item.Tag;

			// MenuMouseLocation holds the last pointer position recorded by menuItem_MouseMove for
			// an entry with an image command.
			if (menuItemStruct.ImageCommand.Length > 0 && MenuMouseLocation.X < 23)
			{
				if (App.UseAutohide)
				{
					App.HideAllCommandWindows();
				}
				App.SendAppKeyin(menuItemStruct.ImageCommand);
				return;
			}

			if (App.UseAutohide)
			{
				App.HideAllCommandWindows();
			}

			// The wrapped Command is sent, so toolsettings entries close and reopen the dialog
			// around the command.
			App.SendAppKeyin(menuItemStruct.Command);

			// update click count
			App.UpdateClickCount("MNU", menuItemStruct.UIPath);
		}

		/// <summary>
		/// While the pointer moves over an entry, shows the command it would run in the
		/// application's message area and switches to a hand cursor over the image strip.
		/// </summary>
		private void menuItem_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Moves with the left button held are ignored, so a press-and-drag does not change the
			// cursor or message.
			if (Control.MouseButtons == MouseButtons.Left)
			{
				return;
			}

			ButtonItem item = (ButtonItem) sender;
			MenuItemStruct menuItemStruct = (MenuItemStruct) item.Tag;

			// Only entries with an image command record the position and change the cursor; for
			// others the cursor is left as it is.
			if (menuItemStruct.ImageCommand.Length > 0)
			{
				MenuMouseLocation = new Point(e.X, e.Y);
				if (e.X < 23)
				{
					Cursor.Current = Cursors.Hand;
				}
				else
				{
					Cursor.Current = Cursors.Default;
				}
			}

			// The message shows the image command when the hand cursor is shown, otherwise the
			// unwrapped CommandXml.
			string tmpCommandXml = "";
			if (Cursor.Current == Cursors.Hand)
			{
				tmpCommandXml = menuItemStruct.ImageCommand;
			}
			else
			{
				tmpCommandXml = menuItemStruct.CommandXml;
			}
            string message = tmpCommandXml;
            App.SendMessage("ShowAppMessage:" + message);
		}

		/// <summary>
		/// Runs a toolbar button on any mouse button release unless the press turned into a drag.
		/// </summary>
		private void button_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (FormDragged == false)
			{
				ButtonItem item = (ButtonItem) sender;
				ButtonItemStruct buttonItemStruct = (ButtonItemStruct) item.Tag;
				string command = buttonItemStruct.MenuItem.Command;

				if (App.UseAutohide)
				{
					App.HideAllCommandWindows();
				}

				// The wrapped command is sent, then the click count is updated under "BTN" with
				// the button's file-name path.
				App.SendAppKeyin(command);

				// update click count
				App.UpdateClickCount("BTN", buttonItemStruct.MenuItem.UIPath);
			}
		}

		/// <summary>
		/// Starts the bradelio.ui.exe file from the assembly folder.
		/// </summary>
		private void CTX_CUSTOMIZE_Click(object sender, System.EventArgs e)
		{
			Process.Start(Path.Combine(App.AssemblyFolderPath, "bradelio.ui.exe"));
		}

        /// <summary>
        /// Clears the image folder path, opens the editor's toolbar panel and opens each bar item's
        /// XML file in it.
        /// </summary>
        private void CTX_EDIT_MODE_Click(object sender, System.EventArgs e)
        {
			App.Images.ImagesFolderPath = "";
            App.Editor.Show();
            App.Editor.Focus();
            App.Editor.LoadPanel("ToolbarPanel");

            // Load current menu and buttons for editing
            if (App.Editor.ToolbarPanel != null)
            {
                foreach (ButtonItem item in MenubarBar.Items)
                {
                    try
                    {
                        // A menu item's Tag holds a BarItemStruct; if the cast fails, the
                        // ButtonItemStruct cast below is tried, and failures of both are ignored.
                        BarItemStruct barItemStruct = (BarItemStruct)item.Tag;
                        App.Editor.ToolbarPanel.OpenDocument(barItemStruct.DocFilePath);
                        continue;
                    }
                    catch
                    { }
                    try
                    {
                        ButtonItemStruct buttonItemStruct = (ButtonItemStruct)item.Tag;
                        App.Editor.ToolbarPanel.OpenDocument(buttonItemStruct.BarItem.DocFilePath);
                    }
                    catch
                    { }
                }
            }
        }


		/// <summary>
		/// Reloads the whole CAD interface rather than only this toolbar.
		/// </summary>
		private void CTX_RELOAD_Click(object sender, System.EventArgs e)
		{
			App.ReloadCADInterface();
		}

		private void MenubarForm_Closed(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Syncs every check mark and visibility with the current App and toolbar state each time
		/// the context menu opens.
		/// </summary>
		private void contextMenu1_Popup(object sender, System.EventArgs e)
		{
            // Exit and its separator are shown or hidden together; edit mode is shown only when
            // App allows editing and checked while it is on.
            CTX_EXIT.Visible = App.AllowUserExit;;
            CTX_EXIT_SEPARATOR.Visible = App.AllowUserExit;
			CTX_EDIT_MODE.Checked = App.EditMode;
            CTX_EDIT_MODE.Visible = App.AllowUserEdit;

            CTX_SHOW_SHORTCUTS.Checked = App.ShowShortcuts;

			CTX_CHANGE_SCREEN.Visible = App.IsTwoApplicationWindows;

			CTX_USE_AUTOHIDE.Checked = App.UseAutohide;

            // All color checks are cleared first so exactly one is checked; an unknown color
            // checks Blue, matching SetToolbarColors' fallback.
            CTX_COLOR_RED.Checked = false;
            CTX_COLOR_BLUE.Checked = false;
            CTX_COLOR_GREEN.Checked = false;
            CTX_COLOR_SILVER.Checked = false;
            CTX_COLOR_GOLD.Checked = false;
            CTX_COLOR_PURPLE.Checked = false;
            CTX_COLOR_ORANGE.Checked = false;
            CTX_COLOR_SUNBURST.Checked = false;
			if (ToolbarColor == "RED")
                CTX_COLOR_RED.Checked = true;
			else if (ToolbarColor == "GREEN")
				CTX_COLOR_GREEN.Checked = true;
			else if (ToolbarColor == "SILVER")
				CTX_COLOR_SILVER.Checked = true;
            else if (ToolbarColor == "GOLD") 
                CTX_COLOR_GOLD.Checked = true;
            else if (ToolbarColor == "ORANGE") 
                CTX_COLOR_ORANGE.Checked = true;
            else if (ToolbarColor == "PURPLE") 
                CTX_COLOR_PURPLE.Checked = true;
            else if (ToolbarColor == "SUNBURST") 
                CTX_COLOR_SUNBURST.Checked = true;
			else
				CTX_COLOR_BLUE.Checked = true;

            // The same clear-then-set pattern for opacity; any value other than 50 to 90 checks
            // 100%.
            CTX_OPACITY_100.Checked = false;
            CTX_OPACITY_90.Checked  = false;
            CTX_OPACITY_80.Checked  = false;
            CTX_OPACITY_70.Checked  = false;
            CTX_OPACITY_60.Checked  = false;
            CTX_OPACITY_50.Checked  = false;

			if (ToolbarOpacity == "50")
				CTX_OPACITY_50.Checked = true;
			else if (ToolbarOpacity == "60")
				CTX_OPACITY_60.Checked = true;
			else if (ToolbarOpacity == "70")
				CTX_OPACITY_70.Checked = true;
			else if (ToolbarOpacity == "80")
				CTX_OPACITY_80.Checked = true;
			else if (ToolbarOpacity == "90")
				CTX_OPACITY_90.Checked = true;
			else
				CTX_OPACITY_100.Checked = true;
		}

		/// <summary>
		/// Toggles App.ShowShortcuts; open menus pick up the change the next time they are opened,
		/// through menu_PopupOpen.
		/// </summary>
		private void CTX_SHOW_SHORTCUTS_Click(object sender, System.EventArgs e)
		{
			App.ShowShortcuts = !App.ShowShortcuts;
			CTX_SHOW_SHORTCUTS.Checked = App.ShowShortcuts;
		}

		/// <summary>
		/// Turning autohide on hides all command windows at once; turning it off hides nothing.
		/// </summary>
		private void CTX_USE_AUTOHIDE_Click(object sender, System.EventArgs e)
		{
			App.UseAutohide = !App.UseAutohide;
			CTX_USE_AUTOHIDE.Checked = App.UseAutohide;
			if (App.UseAutohide == true)
			{
				App.HideAllCommandWindows();
			}
		}

		/// <summary>
		/// Each color handler stores the new color and repaints immediately; the value is kept in
		/// ToolbarColor for the save and popup code.
		/// </summary>
		private void CTX_COLOR_RED_Click(object sender, System.EventArgs e)
		{
			ToolbarColor = "RED";
			SetToolbarColors();
		}

		private void CTX_COLOR_BLUE_Click(object sender, System.EventArgs e)
		{
			ToolbarColor = "BLUE";
			SetToolbarColors();
		}

		private void CTX_COLOR_GREEN_Click(object sender, System.EventArgs e)
		{
			ToolbarColor = "GREEN";
			SetToolbarColors();
		}

		private void CTX_COLOR_SILVER_Click(object sender, System.EventArgs e)
		{
			ToolbarColor = "SILVER";
			SetToolbarColors();
		}

        private void CTX_COLOR_GOLD_Click(object sender, System.EventArgs e)
        {
            ToolbarColor = "GOLD";
            SetToolbarColors();
        }

		/// <summary>
		/// Each opacity handler stores the percentage string and reapplies it at once.
		/// </summary>
		private void CTX_OPACITY_100_Click(object sender, System.EventArgs e)
		{
			ToolbarOpacity = "100";
			SetToolbarOpacity();
		}

		private void CTX_OPACITY_90_Click(object sender, System.EventArgs e)
		{
			ToolbarOpacity = "90";
			SetToolbarOpacity();
		}

		private void CTX_OPACITY_80_Click(object sender, System.EventArgs e)
		{
			ToolbarOpacity = "80";
			SetToolbarOpacity();
		}

		private void CTX_OPACITY_70_Click(object sender, System.EventArgs e)
		{
			ToolbarOpacity = "70";
			SetToolbarOpacity();
		}

		private void CTX_OPACITY_60_Click(object sender, System.EventArgs e)
		{
			ToolbarOpacity = "60";
			SetToolbarOpacity();
		}

		private void CTX_OPACITY_50_Click(object sender, System.EventArgs e)
		{
			ToolbarOpacity = "50";
			SetToolbarOpacity();
		}

		/// <summary>
		/// Before a menu opens, sets or clears the shortcut text of its direct entries according to
		/// App.ShowShortcuts.
		/// </summary>
		private void menu_PopupOpen(object sender, DevComponents.DotNetBar.PopupOpenEventArgs e)
		{ 
			ButtonItem menuItem = (ButtonItem) sender;
			foreach (ButtonItem subItem in menuItem.SubItems)
			{
				// With shortcuts hidden every entry is cleared, including ones without a
				// MenuItemStruct.
				if (App.ShowShortcuts == false)
				{
					subItem.AlternateShortCutText = "";
				}
				else
				{
					// Entries without a MenuItemStruct Tag, such as the invalid-file error entry,
					// are skipped when shortcuts are shown.
					if (!(subItem.Tag is MenuItemStruct)) continue;
					MenuItemStruct subMenuItemStruct = (MenuItemStruct) subItem.Tag;
					subItem.AlternateShortCutText = subMenuItemStruct.Shortcut;
				}
			}
		}

		/// <summary>
		/// Opens the user guide from the assembly folder through a platform-specific keyin.
		/// </summary>
		private void CTX_USER_GUIDE_Click(object sender, System.EventArgs e)
		{
			// The path uses backslashes; the non-MicroStation keyin converts them, so a folder
			// "C:\App" gives "C:/App/Documentation/UserGuide/UserGuide.htm" inside quotes.
			string usr_guide_path = App.AssemblyFolderPath + "\\Documentation\\UserGuide\\UserGuide.htm";
			string keyin = "";
			if (App.IsMicroStation) keyin = "bradelio ui run " + usr_guide_path;
			else                    keyin = "(bradelio-ui-run " + "\"" + usr_guide_path.Replace("\\", "/") + "\")";
			if (App.UseAutohide) App.HideAllCommandWindows();
			App.SendAppKeyin(keyin);
		}

		/// <summary>
		/// Orange, purple and sunburst follow the same store-and-repaint pattern as the other color
		/// handlers.
		/// </summary>
		private void CTX_COLOR_ORANGE_Click(object sender, System.EventArgs e)
		{
			ToolbarColor = "ORANGE";
			SetToolbarColors();	
		}

		private void CTX_COLOR_PURPLE_Click(object sender, System.EventArgs e)
		{
			ToolbarColor = "PURPLE";
			SetToolbarColors();	
		}

		private void CTX_COLOR_SUNBURST_Click(object sender, System.EventArgs e)
		{
			ToolbarColor = "SUNBURST";
			SetToolbarColors();	
		}

		#endregion


	}
}
