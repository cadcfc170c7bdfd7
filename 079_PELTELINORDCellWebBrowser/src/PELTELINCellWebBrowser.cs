/*
 * Hosts a WebBrowser that shows a local HTML page and turns some link clicks into key-in commands.
 * The Load handler and LoadPage set the URL from Page. DocumentCompleted hooks every link's Click.
 * LinkClick sends a command when the href carries the bradelio: prefix, then clears the navigate
 * flag; the Navigating handler reads that flag to cancel the link's own navigation. Closing the
 * form clears KeyinCommands.IsWindowRunning, so the next key-in builds a new window.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.WinForms;
using Bentley.MstnPlatformNET.InteropServices;
using System.Windows.Forms;
namespace PELTELIN.ORD.CellWebBrowser
{
    public class PELTELINCellWebBrowser : Adapter
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.WebBrowser CellBrowser;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripTextBox AddressTextBox;

        private bool navigate = true;
        public string Page { get; set; }

        public PELTELINCellWebBrowser(string page)
        {
            InitializeComponent();
            Page = page;
        }
        private void PELTELINCellWebBrowser_Load(object sender, EventArgs e)
        {
            LoadPage();
        }
        public void LoadPage()
        {
            // Goes two levels up from the assembly file: for C:\A\B\x.dll the first parent is
            // C:\A\B, the second is C:\A, so pages load from C:\A\Cell\.
            string baseDir = string.Format(Directory.GetParent(Directory.GetParent(Assembly.GetExecutingAssembly().Location).ToString()).FullName + "\\Cell\\");
            CellBrowser.Url = new System.Uri(string.Format("file:///{0}{1}", baseDir, Page));
        }
        private void CellBrowser_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            for (int i = 0; i < CellBrowser.Document.Links.Count; i++)
            {
                // Runs on each completed document, so every newly loaded page gets its links
                // hooked.
                CellBrowser.Document.Links[i].Click += LinkClick;
            }
        }
        private void CellBrowser_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            // The flag blocks only the next navigation and then resets, so a bradelio link cancels
            // its own navigation and later links still work.
            if (!navigate)
            {
                e.Cancel = true;
                navigate = true;
            }
        }
        private void LinkClick(object sender, System.EventArgs e)
        {
            //Allow Navigation to non-Cad Pilot commands
            navigate = true;
            var linkEvent = (System.Windows.Forms.HtmlElement)sender;
            // Keeps the text after the last slash, so an href ending in /bradelio:abc gives
            // bradelio:abc, and the colon split below leaves abc. The prefix test ignores case.
            string cmd = linkEvent.GetAttribute("href").Split('/').Last();
            if (cmd.ToLower().Contains("bradelio:"))
            {
                cmd = cmd.Split(':').Last();
                Utilities.ComApp.CadInputQueue.SendCommand(cmd, false);
                //Dont allow Navigation to Link
                navigate = false;
            }
        }
        private void PELTELINCellWebBrowser_FormClosed(object sender, FormClosedEventArgs e)
        {
            // This window is closing, so the next key-in must create a fresh one rather than reuse
            // it.
            KeyinCommands.IsWindowRunning = false;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.CellBrowser = new System.Windows.Forms.WebBrowser();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.AddressTextBox = new System.Windows.Forms.ToolStripTextBox();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // CellBrowser
            // 
            this.CellBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.CellBrowser.Location = new System.Drawing.Point(0, 0);
            this.CellBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this.CellBrowser.Name = "CellBrowser";
            this.CellBrowser.Size = new System.Drawing.Size(800, 450);
            this.CellBrowser.TabIndex = 0;
            this.CellBrowser.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.CellBrowser_DocumentCompleted);
            this.CellBrowser.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.CellBrowser_Navigating);
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.AddressTextBox});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(800, 25);
            this.toolStrip1.TabIndex = 1;
            this.toolStrip1.Text = "toolStrip1";
            this.toolStrip1.Visible = false;
            // 
            // AddressTextBox
            // 
            this.AddressTextBox.Name = "AddressTextBox";
            this.AddressTextBox.Size = new System.Drawing.Size(500, 25);
            // 
            // PELTELINCellWebBrowser
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.CellBrowser);
            this.Name = "PELTELINCellWebBrowser";
            this.ShowIcon = false;
            this.Text = "PELTELINCellWebBrowser";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.PELTELINCellWebBrowser_FormClosed);
            this.Load += new System.EventHandler(this.PELTELINCellWebBrowser_Load);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
