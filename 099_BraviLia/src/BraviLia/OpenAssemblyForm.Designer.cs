using System.Windows.Controls;
using System.Windows.Forms;

namespace BraviLia
{
    partial class OpenAssemblyForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Integration.ElementHost ehOpenAssembly;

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
            this.ehOpenAssembly = new System.Windows.Forms.Integration.ElementHost();
            this.SuspendLayout();
            // 
            // ehOpenAssembly
            // 
            this.ehOpenAssembly.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ehOpenAssembly.Location = new System.Drawing.Point(0, 0);
            this.ehOpenAssembly.Name = "ehOpenAssembly";
            this.ehOpenAssembly.Size = new System.Drawing.Size(800, 710);
            this.ehOpenAssembly.TabIndex = 0;
            this.ehOpenAssembly.Text = "elementHost1";
            this.ehOpenAssembly.Child = null;
            // 
            // OpenAssemblyForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 710);
            this.Controls.Add(this.ehOpenAssembly);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "OpenAssemblyForm";
            this.Text = "Open Assembly";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.OpenAssemblyForm_FormClosed);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
