using System;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Windows.Forms.Integration;

using CefSharp;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
{
    public class TopoLoginForm : Form
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TopoLoginForm));
            this.webBrowser1 = new ElementHost();
            this.SuspendLayout();
            // 
            // webBrowser1
            // 
            resources.ApplyResources(this.webBrowser1, "webBrowser1");
            this.webBrowser1.Name = "webBrowser1";
            // 
            // TopoLoginForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.webBrowser1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TopoLoginForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.Form1_Load);
            this.ResumeLayout(false);

        }

        #endregion
        private bool m_stillLoading;
        private CefSharp.Wpf.ChromiumWebBrowser chromiumWebBrowser;
        private ElementHost webBrowser1;
        public TopoLoginForm()
        {
            InitializeComponent();
        }
        public string LoginURL { get; set; }
        public CefSharp.Wpf.ChromiumWebBrowser WebBrowser { get { return this.chromiumWebBrowser; } }
        private void Form1_Load(object sender, EventArgs e)
        {
            this.chromiumWebBrowser = new CefSharp.Wpf.ChromiumWebBrowser();
            this.chromiumWebBrowser.LoadingStateChanged += ChromiumWebBrowser_LoadingStateChanged;
            this.webBrowser1.Child = this.chromiumWebBrowser;
            this.chromiumWebBrowser.IsBrowserInitializedChanged += (sender1, args) =>
            {
                if (this.chromiumWebBrowser.IsBrowserInitialized) { this.chromiumWebBrowser.Load(this.LoginURL); }
            };
        }
        public void ShowLogin()
        {
            this.m_stillLoading = true;
            var startWait = DateTime.Now;
            while (this.m_stillLoading)
            {
                Task.Delay(10).Wait();
                System.Windows.Forms.Application.DoEvents();
                if ((DateTime.Now - startWait).TotalSeconds > 10)
                {
                    break;
                }
            }
            if (this.DialogResult == DialogResult.None)
            {
                this.ShowDialog();
            }
        }
        private void ChromiumWebBrowser_LoadingStateChanged(object sender, LoadingStateChangedEventArgs e)
        {
            string url = "";
            try { this.Invoke(new Action(() => { url = this.chromiumWebBrowser.Address; })); }
            catch (Exception) { }
            ;
            if (url == null)
            {
                return;
            }
            if (url.Contains("sharing/oauth2/authorize"))
            {
                this.m_stillLoading = false;
                return;
            }
            if (!url.Contains("login"))
            {
                if (url.Contains("redirect"))
                {
                    this.m_stillLoading = false;
                    if ((Control.ModifierKeys & Keys.Shift) == 0)
                    {
                        this.DialogResult = DialogResult.OK;
                        return;
                    }
                }
                else if (url.StartsWith(this.LoginURL))
                {
                    this.m_stillLoading = false;
                    if ((Control.ModifierKeys & Keys.Shift) == 0)
                    {
                        this.DialogResult = DialogResult.OK;
                    }
                }
            }
        }
    }
}
