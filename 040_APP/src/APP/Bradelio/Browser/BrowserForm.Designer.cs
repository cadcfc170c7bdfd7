namespace APP.Bradelio.Browser
{
    internal partial class BrowserForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BrowserForm));
            this.barButtons = new DevComponents.DotNetBar.Bar();
            this.bBack = new DevComponents.DotNetBar.ButtonItem();
            this.bForward = new DevComponents.DotNetBar.ButtonItem();
            this.bAddress = new DevComponents.DotNetBar.ComboBoxItem();
            this.bRefresh = new DevComponents.DotNetBar.ButtonItem();
            this.bStop = new DevComponents.DotNetBar.ButtonItem();
            this.bSearch = new DevComponents.DotNetBar.ButtonItem();
            this.bHome = new DevComponents.DotNetBar.ButtonItem();
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.bar1 = new DevComponents.DotNetBar.Bar();
            this.lblStatus = new DevComponents.DotNetBar.LabelX();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.MNU_File = new System.Windows.Forms.ToolStripMenuItem();
            this.MNU_File_Back = new System.Windows.Forms.ToolStripMenuItem();
            this.MNU_File_Forward = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MNU_File_Refresh = new System.Windows.Forms.ToolStripMenuItem();
            this.MNU_File_Stop = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.MNU_File_Search = new System.Windows.Forms.ToolStripMenuItem();
            this.MNU_File_Home = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.MNU_File_Print = new System.Windows.Forms.ToolStripMenuItem();
            this.MNU_File_PrintPreview = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.MNU_File_Close = new System.Windows.Forms.ToolStripMenuItem();
            ((System.ComponentModel.ISupportInitialize)(this.barButtons)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bar1)).BeginInit();
            this.bar1.SuspendLayout();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // barButtons
            // 
            this.barButtons.AccessibleDescription = "DotNetBar Bar (barButtons)";
            this.barButtons.AccessibleName = "DotNetBar Bar";
            this.barButtons.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.barButtons.CanDockLeft = false;
            this.barButtons.CanDockRight = false;
            this.barButtons.CanUndock = false;
            this.barButtons.Dock = System.Windows.Forms.DockStyle.Top;
            this.barButtons.DockLine = 1;
            this.barButtons.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Office2003;
            this.barButtons.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.bBack,
            this.bForward,
            this.bAddress,
            this.bRefresh,
            this.bStop,
            this.bSearch,
            this.bHome});
            this.barButtons.Location = new System.Drawing.Point(0, 24);
            this.barButtons.Name = "barButtons";
            this.barButtons.Size = new System.Drawing.Size(473, 28);
            this.barButtons.Stretch = true;
            this.barButtons.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.barButtons.TabIndex = 3;
            this.barButtons.TabNavigation = true;
            this.barButtons.TabStop = false;
            this.barButtons.Text = "Location";
            // 
            // bBack
            // 
            this.bBack.GlobalName = "bGo";
            this.bBack.Image = ((System.Drawing.Image)(resources.GetObject("bBack.Image")));
            this.bBack.Name = "bBack";
            this.bBack.Text = "Go";
            this.bBack.Click += new System.EventHandler(this.BarItemClick);
            // 
            // bForward
            // 
            this.bForward.Image = ((System.Drawing.Image)(resources.GetObject("bForward.Image")));
            this.bForward.Name = "bForward";
            this.bForward.Text = "bForward";
            this.bForward.Click += new System.EventHandler(this.BarItemClick);
            // 
            // bAddress
            // 
            this.bAddress.DropDownHeight = 106;
            this.bAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown;
            this.bAddress.ItemHeight = 17;
            this.bAddress.Name = "bAddress";
            this.bAddress.Stretch = true;
            // 
            // bRefresh
            // 
            this.bRefresh.BeginGroup = true;
            this.bRefresh.Image = ((System.Drawing.Image)(resources.GetObject("bRefresh.Image")));
            this.bRefresh.Name = "bRefresh";
            this.bRefresh.Text = "bRefresh";
            this.bRefresh.Click += new System.EventHandler(this.BarItemClick);
            // 
            // bStop
            // 
            this.bStop.Image = ((System.Drawing.Image)(resources.GetObject("bStop.Image")));
            this.bStop.Name = "bStop";
            this.bStop.Text = "bStop";
            this.bStop.Click += new System.EventHandler(this.BarItemClick);
            // 
            // bSearch
            // 
            this.bSearch.BeginGroup = true;
            this.bSearch.Image = ((System.Drawing.Image)(resources.GetObject("bSearch.Image")));
            this.bSearch.Name = "bSearch";
            this.bSearch.Text = "bSearch";
            this.bSearch.Click += new System.EventHandler(this.BarItemClick);
            // 
            // bHome
            // 
            this.bHome.BeginGroup = true;
            this.bHome.Image = ((System.Drawing.Image)(resources.GetObject("bHome.Image")));
            this.bHome.Name = "bHome";
            this.bHome.Text = "bHome";
            this.bHome.Click += new System.EventHandler(this.BarItemClick);
            // 
            // webBrowser1
            // 
            this.webBrowser1.AllowWebBrowserDrop = false;
            this.webBrowser1.CausesValidation = false;
            this.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser1.Location = new System.Drawing.Point(0, 52);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.ScriptErrorsSuppressed = true;
            this.webBrowser1.Size = new System.Drawing.Size(473, 226);
            this.webBrowser1.TabIndex = 0;
            this.webBrowser1.WebBrowserShortcutsEnabled = false;
            this.webBrowser1.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.webBrowser1_DocumentCompleted);
            // 
            // bar1
            // 
            this.bar1.Controls.Add(this.lblStatus);
            this.bar1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.bar1.Location = new System.Drawing.Point(0, 278);
            this.bar1.Name = "bar1";
            this.bar1.Size = new System.Drawing.Size(473, 25);
            this.bar1.Stretch = true;
            this.bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            this.bar1.TabIndex = 7;
            this.bar1.TabStop = false;
            this.bar1.Text = "bar1";
            // 
            // lblStatus
            // 
            this.lblStatus.BackgroundStyle.Class = "";
            this.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblStatus.Location = new System.Drawing.Point(0, 2);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(473, 23);
            this.lblStatus.TabIndex = 1;
            this.lblStatus.Text = " Blank Page";
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MNU_File});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(473, 24);
            this.menuStrip1.TabIndex = 8;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // MNU_File
            // 
            this.MNU_File.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MNU_File_Back,
            this.MNU_File_Forward,
            this.toolStripSeparator1,
            this.MNU_File_Refresh,
            this.MNU_File_Stop,
            this.toolStripSeparator2,
            this.MNU_File_Search,
            this.MNU_File_Home,
            this.toolStripSeparator3,
            this.MNU_File_Print,
            this.MNU_File_PrintPreview,
            this.toolStripSeparator4,
            this.MNU_File_Close});
            this.MNU_File.Name = "MNU_File";
            this.MNU_File.Size = new System.Drawing.Size(37, 20);
            this.MNU_File.Text = "&File";
            this.MNU_File.Click += new System.EventHandler(this.MNU_File_Click);
            // 
            // MNU_File_Back
            // 
            this.MNU_File_Back.Image = ((System.Drawing.Image)(resources.GetObject("MNU_File_Back.Image")));
            this.MNU_File_Back.Name = "MNU_File_Back";
            this.MNU_File_Back.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_Back.Text = "&Back";
            this.MNU_File_Back.Click += new System.EventHandler(this.MNU_File_Back_Click);
            // 
            // MNU_File_Forward
            // 
            this.MNU_File_Forward.Image = ((System.Drawing.Image)(resources.GetObject("MNU_File_Forward.Image")));
            this.MNU_File_Forward.Name = "MNU_File_Forward";
            this.MNU_File_Forward.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_Forward.Text = "&Forward";
            this.MNU_File_Forward.Click += new System.EventHandler(this.MNU_File_Forward_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(140, 6);
            // 
            // MNU_File_Refresh
            // 
            this.MNU_File_Refresh.Image = ((System.Drawing.Image)(resources.GetObject("MNU_File_Refresh.Image")));
            this.MNU_File_Refresh.Name = "MNU_File_Refresh";
            this.MNU_File_Refresh.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_Refresh.Text = "&Refresh";
            this.MNU_File_Refresh.Click += new System.EventHandler(this.MNU_File_Refresh_Click);
            // 
            // MNU_File_Stop
            // 
            this.MNU_File_Stop.Image = ((System.Drawing.Image)(resources.GetObject("MNU_File_Stop.Image")));
            this.MNU_File_Stop.Name = "MNU_File_Stop";
            this.MNU_File_Stop.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_Stop.Text = "&Stop";
            this.MNU_File_Stop.Click += new System.EventHandler(this.MNU_File_Stop_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(140, 6);
            // 
            // MNU_File_Search
            // 
            this.MNU_File_Search.Image = ((System.Drawing.Image)(resources.GetObject("MNU_File_Search.Image")));
            this.MNU_File_Search.Name = "MNU_File_Search";
            this.MNU_File_Search.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_Search.Text = "S&earch";
            this.MNU_File_Search.Click += new System.EventHandler(this.MNU_File_Search_Click);
            // 
            // MNU_File_Home
            // 
            this.MNU_File_Home.Image = ((System.Drawing.Image)(resources.GetObject("MNU_File_Home.Image")));
            this.MNU_File_Home.Name = "MNU_File_Home";
            this.MNU_File_Home.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_Home.Text = "&Home";
            this.MNU_File_Home.Click += new System.EventHandler(this.MNU_File_Home_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(140, 6);
            // 
            // MNU_File_Print
            // 
            this.MNU_File_Print.Image = ((System.Drawing.Image)(resources.GetObject("MNU_File_Print.Image")));
            this.MNU_File_Print.Name = "MNU_File_Print";
            this.MNU_File_Print.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_Print.Text = "&Print";
            this.MNU_File_Print.Click += new System.EventHandler(this.MNU_File_Print_Click);
            // 
            // MNU_File_PrintPreview
            // 
            this.MNU_File_PrintPreview.Image = ((System.Drawing.Image)(resources.GetObject("MNU_File_PrintPreview.Image")));
            this.MNU_File_PrintPreview.Name = "MNU_File_PrintPreview";
            this.MNU_File_PrintPreview.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_PrintPreview.Text = "Print Pre&view";
            this.MNU_File_PrintPreview.Click += new System.EventHandler(this.MNU_File_PrintPreview_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(140, 6);
            // 
            // MNU_File_Close
            // 
            this.MNU_File_Close.Name = "MNU_File_Close";
            this.MNU_File_Close.Size = new System.Drawing.Size(143, 22);
            this.MNU_File_Close.Text = "&Close";
            this.MNU_File_Close.Click += new System.EventHandler(this.MNU_File_Close_Click);
            // 
            // BrowserForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoValidate = System.Windows.Forms.AutoValidate.Disable;
            this.CausesValidation = false;
            this.ClientSize = new System.Drawing.Size(473, 303);
            this.Controls.Add(this.webBrowser1);
            this.Controls.Add(this.bar1);
            this.Controls.Add(this.barButtons);
            this.Controls.Add(this.menuStrip1);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(300, 150);
            this.Name = "BrowserForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Bradelio UI - Internet Explorer";
            this.VisibleChanged += new System.EventHandler(this.BrowserForm_VisibleChanged);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.BrowserForm_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.barButtons)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bar1)).EndInit();
            this.bar1.ResumeLayout(false);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private DevComponents.DotNetBar.Bar barButtons;
        private DevComponents.DotNetBar.ButtonItem bBack;
        private DevComponents.DotNetBar.ButtonItem bForward;
        private DevComponents.DotNetBar.ButtonItem bStop;
        private DevComponents.DotNetBar.ButtonItem bRefresh;
        private DevComponents.DotNetBar.ButtonItem bHome;
        private DevComponents.DotNetBar.ButtonItem bSearch;
        private System.Windows.Forms.WebBrowser webBrowser1;
        private DevComponents.DotNetBar.Bar bar1;
        private DevComponents.DotNetBar.LabelX lblStatus;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem MNU_File;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_Back;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_Forward;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_Stop;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_Refresh;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_Home;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_Search;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_Print;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_PrintPreview;
        private DevComponents.DotNetBar.ComboBoxItem bAddress;
        private System.Windows.Forms.ToolStripMenuItem MNU_File_Close;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
    }
}
