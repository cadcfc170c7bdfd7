using System.Windows.Controls;

namespace BraviLia
{
    partial class MainForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.TabPage AssemblyCreation;
        private System.Windows.Forms.Integration.ElementHost eHostAC;
        private System.Windows.Forms.TabPage Labels;
        private System.Windows.Forms.Integration.ElementHost eHostLabels;
        private System.Windows.Forms.TabPage ToolsSettings;
        private System.Windows.Forms.Integration.ElementHost eHostTool;
        private System.Windows.Forms.TabPage UserSettings;
        private System.Windows.Forms.Integration.ElementHost eHostUser;
        public System.Windows.Forms.TabControl tabMain;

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
            this.tabMain = new System.Windows.Forms.TabControl();
            this.AssemblyCreation = new System.Windows.Forms.TabPage();
            this.eHostAC = new System.Windows.Forms.Integration.ElementHost();
            this.Labels = new System.Windows.Forms.TabPage();
            this.eHostLabels = new System.Windows.Forms.Integration.ElementHost();
            this.ToolsSettings = new System.Windows.Forms.TabPage();
            this.eHostTool = new System.Windows.Forms.Integration.ElementHost();
            this.UserSettings = new System.Windows.Forms.TabPage();
            this.eHostUser = new System.Windows.Forms.Integration.ElementHost();
            this.tabMain.SuspendLayout();
            this.AssemblyCreation.SuspendLayout();
            this.Labels.SuspendLayout();
            this.ToolsSettings.SuspendLayout();
            this.UserSettings.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabMain
            // 
            this.tabMain.Alignment = System.Windows.Forms.TabAlignment.Right;
            this.tabMain.Controls.Add(this.AssemblyCreation);
            this.tabMain.Controls.Add(this.Labels);
            this.tabMain.Controls.Add(this.ToolsSettings);
            this.tabMain.Controls.Add(this.UserSettings);
            this.tabMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabMain.Location = new System.Drawing.Point(0, 0);
            this.tabMain.Multiline = true;
            this.tabMain.Name = "tabMain";
            this.tabMain.SelectedIndex = 0;
            this.tabMain.Size = new System.Drawing.Size(399, 601);
            this.tabMain.TabIndex = 0;
            // 
            // AssemblyCreation
            // 
            this.AssemblyCreation.Controls.Add(this.eHostAC);
            this.AssemblyCreation.Location = new System.Drawing.Point(4, 4);
            this.AssemblyCreation.Name = "AssemblyCreation";
            this.AssemblyCreation.Padding = new System.Windows.Forms.Padding(3);
            this.AssemblyCreation.Size = new System.Drawing.Size(372, 593);
            this.AssemblyCreation.TabIndex = 0;
            this.AssemblyCreation.Text = "AssemblyCreation";
            this.AssemblyCreation.UseVisualStyleBackColor = true;
            // 
            // eHostAC
            // 
            this.eHostAC.Dock = System.Windows.Forms.DockStyle.Fill;
            this.eHostAC.Location = new System.Drawing.Point(3, 3);
            this.eHostAC.Name = "eHostAC";
            this.eHostAC.Size = new System.Drawing.Size(366, 587);
            this.eHostAC.TabIndex = 0;
            this.eHostAC.Text = "elementHost1";
            this.eHostAC.Child = null;
            // 
            // Labels
            // 
            this.Labels.Controls.Add(this.eHostLabels);
            this.Labels.Location = new System.Drawing.Point(4, 4);
            this.Labels.Name = "Labels";
            this.Labels.Padding = new System.Windows.Forms.Padding(3);
            this.Labels.Size = new System.Drawing.Size(372, 593);
            this.Labels.TabIndex = 1;
            this.Labels.Text = "Labels";
            this.Labels.UseVisualStyleBackColor = true;
            // 
            // eHostLabels
            // 
            this.eHostLabels.Dock = System.Windows.Forms.DockStyle.Fill;
            this.eHostLabels.Location = new System.Drawing.Point(3, 3);
            this.eHostLabels.Name = "eHostLabels";
            this.eHostLabels.Size = new System.Drawing.Size(366, 587);
            this.eHostLabels.TabIndex = 0;
            this.eHostLabels.Child = null;
            // 
            // ToolsSettings
            // 
            this.ToolsSettings.Controls.Add(this.eHostTool);
            this.ToolsSettings.Location = new System.Drawing.Point(4, 4);
            this.ToolsSettings.Name = "ToolsSettings";
            this.ToolsSettings.Size = new System.Drawing.Size(390, 593);
            this.ToolsSettings.TabIndex = 2;
            this.ToolsSettings.Text = "Tools and Settings";
            this.ToolsSettings.UseVisualStyleBackColor = true;
            // 
            // eHostTool
            // 
            this.eHostTool.Dock = System.Windows.Forms.DockStyle.Fill;
            this.eHostTool.Location = new System.Drawing.Point(0, 0);
            this.eHostTool.Name = "eHostTool";
            this.eHostTool.Size = new System.Drawing.Size(372, 593);
            this.eHostTool.TabIndex = 0;
            this.eHostTool.Child = null;
            // 
            // UserSettings
            // 
            this.UserSettings.Controls.Add(this.eHostUser);
            this.UserSettings.Location = new System.Drawing.Point(4, 4);
            this.UserSettings.Name = "UserSettings";
            this.UserSettings.Size = new System.Drawing.Size(372, 593);
            this.UserSettings.TabIndex = 3;
            this.UserSettings.Text = "User Settings";
            this.UserSettings.UseVisualStyleBackColor = true;
            // 
            // eHostUser
            // 
            this.eHostUser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.eHostUser.Location = new System.Drawing.Point(0, 0);
            this.eHostUser.Name = "eHostUser";
            this.eHostUser.Size = new System.Drawing.Size(372, 593);
            this.eHostUser.TabIndex = 0;
            this.eHostUser.Child = null;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(399, 601);
            this.Controls.Add(this.tabMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Name = "MainForm";
            this.Text = "PELTELIN Signs";
            this.tabMain.ResumeLayout(false);
            this.AssemblyCreation.ResumeLayout(false);
            this.Labels.ResumeLayout(false);
            this.ToolsSettings.ResumeLayout(false);
            this.UserSettings.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
