namespace DordaDor
{
    partial class DordaDor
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
            this.buttonSync = new System.Windows.Forms.Button();
            this.backgroundWorkerSync = new System.ComponentModel.BackgroundWorker();
            this.textboxInfo = new System.Windows.Forms.RichTextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.textBoxMicroStationPath = new System.Windows.Forms.TextBox();
            this.textBoxCellLibrariesPath = new System.Windows.Forms.TextBox();
            this.textBoxBlockLibrariesPath = new System.Windows.Forms.TextBox();
            this.buttonBrowseMicroStationPath = new System.Windows.Forms.Button();
            this.buttonBrowseCellLibraries = new System.Windows.Forms.Button();
            this.buttonBrowseBlockLibraries = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // buttonSync
            // 
            this.buttonSync.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonSync.Location = new System.Drawing.Point(12, 452);
            this.buttonSync.Name = "buttonSync";
            this.buttonSync.Size = new System.Drawing.Size(93, 23);
            this.buttonSync.TabIndex = 2;
            this.buttonSync.Text = "Sync";
            this.buttonSync.UseVisualStyleBackColor = true;
            this.buttonSync.Click += new System.EventHandler(this.buttonSync_Click);
            // 
            // backgroundWorkerSync
            // 
            this.backgroundWorkerSync.WorkerReportsProgress = true;
            this.backgroundWorkerSync.WorkerSupportsCancellation = true;
            this.backgroundWorkerSync.DoWork += new System.ComponentModel.DoWorkEventHandler(this.backgroundWorkerSync_DoWork);
            this.backgroundWorkerSync.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.backgroundWorkerSync_ProgressChanged);
            this.backgroundWorkerSync.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.backgroundWorker1_RunWorkerCompleted);
            // 
            // textboxInfo
            // 
            this.textboxInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textboxInfo.Location = new System.Drawing.Point(12, 106);
            this.textboxInfo.Name = "textboxInfo";
            this.textboxInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
            this.textboxInfo.Size = new System.Drawing.Size(418, 340);
            this.textboxInfo.TabIndex = 3;
            this.textboxInfo.Text = "";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(9, 9);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(94, 13);
            this.label1.TabIndex = 5;
            this.label1.Text = "MicroStation Path:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(9, 38);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(114, 13);
            this.label2.TabIndex = 6;
            this.label2.Text = "Cell Libraries Directory:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(9, 67);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(118, 13);
            this.label3.TabIndex = 7;
            this.label3.Text = "Block Libraries Dirctory:";
            // 
            // textBoxMicroStationPath
            // 
            this.textBoxMicroStationPath.Location = new System.Drawing.Point(128, 6);
            this.textBoxMicroStationPath.Name = "textBoxMicroStationPath";
            this.textBoxMicroStationPath.Size = new System.Drawing.Size(274, 20);
            this.textBoxMicroStationPath.TabIndex = 8;
            // 
            // textBoxCellLibrariesPath
            // 
            this.textBoxCellLibrariesPath.Location = new System.Drawing.Point(128, 35);
            this.textBoxCellLibrariesPath.Name = "textBoxCellLibrariesPath";
            this.textBoxCellLibrariesPath.Size = new System.Drawing.Size(274, 20);
            this.textBoxCellLibrariesPath.TabIndex = 9;
            // 
            // textBoxBlockLibrariesPath
            // 
            this.textBoxBlockLibrariesPath.Location = new System.Drawing.Point(128, 64);
            this.textBoxBlockLibrariesPath.Name = "textBoxBlockLibrariesPath";
            this.textBoxBlockLibrariesPath.Size = new System.Drawing.Size(274, 20);
            this.textBoxBlockLibrariesPath.TabIndex = 10;
            // 
            // buttonBrowseMicroStationPath
            // 
            this.buttonBrowseMicroStationPath.Location = new System.Drawing.Point(408, 3);
            this.buttonBrowseMicroStationPath.Name = "buttonBrowseMicroStationPath";
            this.buttonBrowseMicroStationPath.Size = new System.Drawing.Size(25, 25);
            this.buttonBrowseMicroStationPath.TabIndex = 11;
            this.buttonBrowseMicroStationPath.Text = "...";
            this.buttonBrowseMicroStationPath.UseVisualStyleBackColor = true;
            this.buttonBrowseMicroStationPath.Click += new System.EventHandler(this.browsePath_Click);
            // 
            // buttonBrowseCellLibraries
            // 
            this.buttonBrowseCellLibraries.Location = new System.Drawing.Point(408, 32);
            this.buttonBrowseCellLibraries.Name = "buttonBrowseCellLibraries";
            this.buttonBrowseCellLibraries.Size = new System.Drawing.Size(25, 25);
            this.buttonBrowseCellLibraries.TabIndex = 12;
            this.buttonBrowseCellLibraries.Text = "...";
            this.buttonBrowseCellLibraries.UseVisualStyleBackColor = true;
            this.buttonBrowseCellLibraries.Click += new System.EventHandler(this.browsePath_Click);
            // 
            // buttonBrowseBlockLibraries
            // 
            this.buttonBrowseBlockLibraries.Location = new System.Drawing.Point(408, 61);
            this.buttonBrowseBlockLibraries.Name = "buttonBrowseBlockLibraries";
            this.buttonBrowseBlockLibraries.Size = new System.Drawing.Size(25, 25);
            this.buttonBrowseBlockLibraries.TabIndex = 13;
            this.buttonBrowseBlockLibraries.Text = "...";
            this.buttonBrowseBlockLibraries.UseVisualStyleBackColor = true;
            this.buttonBrowseBlockLibraries.Click += new System.EventHandler(this.browsePath_Click);
            // 
            // DordaDor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(442, 487);
            this.Controls.Add(this.buttonBrowseBlockLibraries);
            this.Controls.Add(this.buttonBrowseCellLibraries);
            this.Controls.Add(this.buttonBrowseMicroStationPath);
            this.Controls.Add(this.textBoxBlockLibrariesPath);
            this.Controls.Add(this.textBoxCellLibrariesPath);
            this.Controls.Add(this.textBoxMicroStationPath);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.textboxInfo);
            this.Controls.Add(this.buttonSync);
            this.Name = "DordaDor";
            this.ShowIcon = false;
            this.Text = "PELTELIN Cell/Block Sync";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.DordaDor_FormClosing);
            this.Load += new System.EventHandler(this.DordaDor_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.Button buttonSync;
        private System.ComponentModel.BackgroundWorker backgroundWorkerSync;
        private System.Windows.Forms.RichTextBox textboxInfo;
        private System.Windows.Forms.TextBox textBoxMicroStationPath;
        private System.Windows.Forms.TextBox textBoxCellLibrariesPath;
        private System.Windows.Forms.TextBox textBoxBlockLibrariesPath;
        private System.Windows.Forms.Button buttonBrowseMicroStationPath;
        private System.Windows.Forms.Button buttonBrowseCellLibraries;
        private System.Windows.Forms.Button buttonBrowseBlockLibraries;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
    }
}
