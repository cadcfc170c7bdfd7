using System.ComponentModel;

namespace ObreRo.Forms
{
    partial class HelpPreviewForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;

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
            webBrowserHelpPreview = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // webBrowserHelpPreview
            // 
            webBrowserHelpPreview.Dock = System.Windows.Forms.DockStyle.Fill;
            webBrowserHelpPreview.Location = new System.Drawing.Point(0, 0);
            webBrowserHelpPreview.MinimumSize = new System.Drawing.Size(20, 20);
            webBrowserHelpPreview.Name = "webBrowserHelpPreview";
            webBrowserHelpPreview.Size = new System.Drawing.Size(784, 761);
            webBrowserHelpPreview.TabIndex = 0;
            // 
            // HelpPreviewForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(784, 761);
            Controls.Add(webBrowserHelpPreview);
            Name = "HelpPreviewForm";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "HelpPreviewForm";
            ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.WebBrowser webBrowserHelpPreview;
    }
}
