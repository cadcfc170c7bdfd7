/*
 * Start page of the editor: its buttons switch the editor to the toolbar or tab list panel, and
 * the open buttons also show that panel's open dialog straight away. LoadInterface turns the
 * buttons on, then turns them off again when licensing reports the distributed version that isn't
 * unlocked. Each gated click handler repeats the same check, so the restriction holds even if a
 * handler runs while its button is enabled. All navigation goes through App.Editor.LoadPanel by
 * panel name.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
namespace APP.Bradelio.Editor.Panels
{
	internal class MainPanel : System.Windows.Forms.UserControl
    {

		#region Constuctors_Destructors

		internal MainPanel(Application app)
        {
            App = app;
            InitializeComponent();
        }

		#endregion Constructors_Destructors

        #region Public Functions

        /// <summary>
        /// Enables first and disables after, so calling it again once the license is unlocked
        /// re-enables all five buttons.
        /// </summary>
        internal void LoadInterface()
        {
            btnToolbarEditor.Enabled = true;
            btnTabListEditor.Enabled = true;
            btnOpenMenu.Enabled = true;
            btnOpenButton.Enabled = true;
            btnOpenTabList.Enabled = true;

            // restrict to very minimium functionality for the freeware version
            if (App.Licensing.DistributedVersion && !App.Licensing.DistributedVersionUnlocked)
            {
                this.btnToolbarEditor.Enabled = false; 
                this.btnTabListEditor.Enabled = false;
                this.btnOpenMenu.Enabled = false;
                this.btnOpenButton.Enabled = false;
                this.btnOpenTabList.Enabled = false;
            }
        }
		#endregion Public Functions

        #region Event Handlers

        /// <summary>
        /// Loads the panel by name with no license check, unlike the handlers below.
        /// </summary>
        private void btnMenuEditor_Click(object sender, EventArgs e)
        {
            App.Editor.LoadPanel("MenuPanel");
        }

        private void btnButtonEditor_Click(object sender, EventArgs e)
        {
            App.Editor.LoadPanel("ButtonPanel");
        }
        /// <summary>
        /// Checks the license itself rather than relying on the button being disabled by
        /// LoadInterface.
        /// </summary>
        private void btnToolbarEditor_Click(object sender, EventArgs e)
        {
            // restrict to very minimium functionality for the freeware version
            if (App.Licensing.DistributedVersion && !App.Licensing.DistributedVersionUnlocked) return;

            App.Editor.LoadPanel("ToolbarPanel");
        }

        /// <summary>
        /// Opens ToolbarPanel, the same panel the button file handler opens, and then calls its
        /// OpenDocument.
        /// </summary>
        private void btnOpenMenu_Click(object sender, EventArgs e)
        {
            // restrict to very minimium functionality for the freeware version
            if (App.Licensing.DistributedVersion && !App.Licensing.DistributedVersionUnlocked) return;

            App.Editor.LoadPanel("ToolbarPanel");

            // ToolbarPanel is checked after LoadPanel because it can still be null, and calling
            // OpenDocument on null would throw.
            if (App.Editor.ToolbarPanel != null)
            {
                App.Editor.ToolbarPanel.OpenDocument();  // show the Menu Open Dialoge without having to click the Menu->Open option
            }
        }
        
        private void btnOpenButton_Click(object sender, EventArgs e)
        {
            // restrict to very minimium functionality for the freeware version
            if (App.Licensing.DistributedVersion && !App.Licensing.DistributedVersionUnlocked) return;

            App.Editor.LoadPanel("ToolbarPanel");

            if (App.Editor.ToolbarPanel != null)
            {
                App.Editor.ToolbarPanel.OpenDocument();  // show the Button Open Dialoge without having to click the Button->Open option
            }
        }

        private void btnTabListEditor_Click(object sender, EventArgs e)
        {
            // restrict to very minimium functionality for the freeware version
            if (App.Licensing.DistributedVersion && !App.Licensing.DistributedVersionUnlocked) return;

            App.Editor.LoadPanel("TabListPanel");
        }

        /// <summary>
        /// Wired to btnOpenTabList; loads TabListPanel and shows its open dialog when the panel
        /// exists.
        /// </summary>
        private void btnTabListOpen_Click(object sender, EventArgs e)
        {
            // restrict to very minimium functionality for the freeware version
            if (App.Licensing.DistributedVersion && !App.Licensing.DistributedVersionUnlocked) return;

            App.Editor.LoadPanel("TabListPanel");

            if (App.Editor.TabListPanel != null)
            {
                App.Editor.TabListPanel.OpenDocument();  // show the Tablist Open Dialoge without having to click the Tablist->Open option
            }
        }
        #endregion
        #region Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only managed disposal releases the components container; base.Dispose runs in either
            // case.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainPanel));
            this.btnOpenMenu = new DevComponents.DotNetBar.ButtonX();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnTabListEditor = new DevComponents.DotNetBar.ButtonX();
            this.groupPanel2 = new DevComponents.DotNetBar.Controls.GroupPanel();
            this.btnOpenTabList = new DevComponents.DotNetBar.ButtonX();
            this.btnToolbarEditor = new DevComponents.DotNetBar.ButtonX();
            this.groupPanel1 = new DevComponents.DotNetBar.Controls.GroupPanel();
            this.btnOpenButton = new DevComponents.DotNetBar.ButtonX();
            this.panel1.SuspendLayout();
            this.groupPanel2.SuspendLayout();
            this.groupPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOpenMenu
            // 
            this.btnOpenMenu.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnOpenMenu.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
            this.btnOpenMenu.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOpenMenu.Image = ((System.Drawing.Image)(resources.GetObject("btnOpenMenu.Image")));
            this.btnOpenMenu.Location = new System.Drawing.Point(43, 36);
            this.btnOpenMenu.Name = "btnOpenMenu";
            this.btnOpenMenu.Size = new System.Drawing.Size(137, 30);
            this.btnOpenMenu.TabIndex = 1;
            this.btnOpenMenu.Text = "  Open Menu File";
            this.btnOpenMenu.Click += new System.EventHandler(this.btnOpenMenu_Click);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.LightSteelBlue;
            this.panel1.Controls.Add(this.btnTabListEditor);
            this.panel1.Controls.Add(this.groupPanel2);
            this.panel1.Controls.Add(this.btnToolbarEditor);
            this.panel1.Controls.Add(this.groupPanel1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(261, 440);
            this.panel1.TabIndex = 4;
            // 
            // btnTabListEditor
            // 
            this.btnTabListEditor.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnTabListEditor.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
            this.btnTabListEditor.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnTabListEditor.Image = ((System.Drawing.Image)(resources.GetObject("btnTabListEditor.Image")));
            this.btnTabListEditor.Location = new System.Drawing.Point(47, 223);
            this.btnTabListEditor.Name = "btnTabListEditor";
            this.btnTabListEditor.Size = new System.Drawing.Size(165, 40);
            this.btnTabListEditor.TabIndex = 6;
            this.btnTabListEditor.Text = "    TabList Editor";
            this.btnTabListEditor.Click += new System.EventHandler(this.btnTabListEditor_Click);
            // 
            // groupPanel2
            // 
            this.groupPanel2.BackColor = System.Drawing.Color.AliceBlue;
            this.groupPanel2.CanvasColor = System.Drawing.SystemColors.Control;
            this.groupPanel2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.groupPanel2.Controls.Add(this.btnOpenTabList);
            this.groupPanel2.Location = new System.Drawing.Point(29, 237);
            this.groupPanel2.Name = "groupPanel2";
            this.groupPanel2.Size = new System.Drawing.Size(202, 83);
            this.groupPanel2.Style.BackColor = System.Drawing.SystemColors.Control;
            this.groupPanel2.Style.BackColor2 = System.Drawing.Color.White;
            this.groupPanel2.Style.BackColorGradientAngle = 180;
            this.groupPanel2.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel2.Style.BorderBottomWidth = 1;
            this.groupPanel2.Style.BorderColor = System.Drawing.Color.Beige;
            this.groupPanel2.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel2.Style.BorderLeftWidth = 1;
            this.groupPanel2.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel2.Style.BorderRightWidth = 1;
            this.groupPanel2.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel2.Style.BorderTopWidth = 1;
            this.groupPanel2.Style.CornerDiameter = 6;
            this.groupPanel2.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.groupPanel2.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.groupPanel2.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.groupPanel2.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            this.groupPanel2.TabIndex = 7;
            // 
            // btnOpenTabList
            // 
            this.btnOpenTabList.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnOpenTabList.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
            this.btnOpenTabList.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOpenTabList.Image = ((System.Drawing.Image)(resources.GetObject("btnOpenTabList.Image")));
            this.btnOpenTabList.Location = new System.Drawing.Point(43, 36);
            this.btnOpenTabList.Name = "btnOpenTabList";
            this.btnOpenTabList.Size = new System.Drawing.Size(137, 30);
            this.btnOpenTabList.TabIndex = 1;
            this.btnOpenTabList.Text = "  Open TabList File";
            this.btnOpenTabList.Click += new System.EventHandler(this.btnTabListOpen_Click);
            // 
            // btnToolbarEditor
            // 
            this.btnToolbarEditor.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnToolbarEditor.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
            this.btnToolbarEditor.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnToolbarEditor.Image = ((System.Drawing.Image)(resources.GetObject("btnToolbarEditor.Image")));
            this.btnToolbarEditor.Location = new System.Drawing.Point(47, 49);
            this.btnToolbarEditor.Name = "btnToolbarEditor";
            this.btnToolbarEditor.Size = new System.Drawing.Size(165, 40);
            this.btnToolbarEditor.TabIndex = 0;
            this.btnToolbarEditor.Text = "    Toolbar Editor";
            this.btnToolbarEditor.Click += new System.EventHandler(this.btnToolbarEditor_Click);
            // 
            // groupPanel1
            // 
            this.groupPanel1.BackColor = System.Drawing.Color.AliceBlue;
            this.groupPanel1.CanvasColor = System.Drawing.SystemColors.Control;
            this.groupPanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.groupPanel1.Controls.Add(this.btnOpenButton);
            this.groupPanel1.Controls.Add(this.btnOpenMenu);
            this.groupPanel1.Location = new System.Drawing.Point(29, 63);
            this.groupPanel1.Name = "groupPanel1";
            this.groupPanel1.Size = new System.Drawing.Size(202, 118);
            this.groupPanel1.Style.BackColor = System.Drawing.SystemColors.Control;
            this.groupPanel1.Style.BackColor2 = System.Drawing.Color.White;
            this.groupPanel1.Style.BackColorGradientAngle = 180;
            this.groupPanel1.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.Style.BorderBottomWidth = 1;
            this.groupPanel1.Style.BorderColor = System.Drawing.Color.Beige;
            this.groupPanel1.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.Style.BorderLeftWidth = 1;
            this.groupPanel1.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.Style.BorderRightWidth = 1;
            this.groupPanel1.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.Style.BorderTopWidth = 1;
            this.groupPanel1.Style.CornerDiameter = 6;
            this.groupPanel1.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.groupPanel1.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.groupPanel1.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.groupPanel1.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            this.groupPanel1.TabIndex = 5;
            // 
            // btnOpenButton
            // 
            this.btnOpenButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnOpenButton.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
            this.btnOpenButton.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOpenButton.Image = ((System.Drawing.Image)(resources.GetObject("btnOpenButton.Image")));
            this.btnOpenButton.Location = new System.Drawing.Point(43, 72);
            this.btnOpenButton.Name = "btnOpenButton";
            this.btnOpenButton.Size = new System.Drawing.Size(137, 30);
            this.btnOpenButton.TabIndex = 2;
            this.btnOpenButton.Text = " Open Button File";
            this.btnOpenButton.Click += new System.EventHandler(this.btnOpenButton_Click);
            // 
            // MainPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Name = "MainPanel";
            this.Size = new System.Drawing.Size(712, 440);
            this.panel1.ResumeLayout(false);
            this.groupPanel2.ResumeLayout(false);
            this.groupPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion

        #region Declarations

        /// <summary>
        /// Kept from the constructor; gives every handler access to Licensing and Editor.
        /// </summary>
        internal Application App;

        private System.ComponentModel.IContainer components;
        private DevComponents.DotNetBar.ButtonX btnOpenMenu;
        private System.Windows.Forms.Panel panel1;
        private DevComponents.DotNetBar.ButtonX btnToolbarEditor;
        private DevComponents.DotNetBar.ButtonX btnOpenButton;
        private DevComponents.DotNetBar.Controls.GroupPanel groupPanel1;
        private DevComponents.DotNetBar.ButtonX btnTabListEditor;
        private DevComponents.DotNetBar.Controls.GroupPanel groupPanel2;
        private DevComponents.DotNetBar.ButtonX btnOpenTabList;
        #endregion
    }
}
