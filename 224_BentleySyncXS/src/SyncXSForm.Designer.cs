using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Bentley.SyncXS
{
    partial class SyncXSForm
    {
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.btnProcess = new System.Windows.Forms.Button();
            this.cboSourceModel = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.chlLevels = new System.Windows.Forms.CheckedListBox();
            this.label2 = new System.Windows.Forms.Label();
            this.lblTargetModel = new System.Windows.Forms.Label();
            this.chkExpandSearchRange = new System.Windows.Forms.CheckBox();
            this.lblHorizontally = new System.Windows.Forms.Label();
            this.lblVertically = new System.Windows.Forms.Label();
            this.txtExpandHorizontally = new System.Windows.Forms.TextBox();
            this.txtExpandVertically = new System.Windows.Forms.TextBox();
            this.chkLevelsToSync = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // btnProcess
            // 
            this.btnProcess.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnProcess.Location = new System.Drawing.Point(143, 313);
            this.btnProcess.Name = "btnProcess";
            this.btnProcess.Size = new System.Drawing.Size(132, 23);
            this.btnProcess.TabIndex = 5;
            this.btnProcess.Text = "Process";
            this.toolTip1.SetToolTip(this.btnProcess, "Generate Requested Output");
            this.btnProcess.UseVisualStyleBackColor = true;
            this.btnProcess.Click += new System.EventHandler(this.btnProcess_Click);
            // 
            // cboSourceModel
            // 
            this.cboSourceModel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.cboSourceModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSourceModel.FormattingEnabled = true;
            this.cboSourceModel.Location = new System.Drawing.Point(111, 12);
            this.cboSourceModel.Name = "cboSourceModel";
            this.cboSourceModel.Size = new System.Drawing.Size(164, 21);
            this.cboSourceModel.TabIndex = 0;
            this.cboSourceModel.SelectedIndexChanged += new System.EventHandler(this.cboSourceModel_SelectedIndexChanged);
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(12, 12);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(93, 18);
            this.label3.TabIndex = 13;
            this.label3.Text = "Source Model:";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // chlLevels
            // 
            this.chlLevels.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.chlLevels.CheckOnClick = true;
            this.chlLevels.FormattingEnabled = true;
            this.chlLevels.IntegralHeight = false;
            this.chlLevels.Location = new System.Drawing.Point(12, 84);
            this.chlLevels.Name = "chlLevels";
            this.chlLevels.Size = new System.Drawing.Size(263, 137);
            this.chlLevels.Sorted = true;
            this.chlLevels.TabIndex = 1;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(14, 39);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(93, 18);
            this.label2.TabIndex = 13;
            this.label2.Text = "Target Model:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblTargetModel
            // 
            this.lblTargetModel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTargetModel.Location = new System.Drawing.Point(108, 36);
            this.lblTargetModel.Name = "lblTargetModel";
            this.lblTargetModel.Size = new System.Drawing.Size(167, 18);
            this.lblTargetModel.TabIndex = 13;
            this.lblTargetModel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkExpandSearchRange
            // 
            this.chkExpandSearchRange.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkExpandSearchRange.AutoSize = true;
            this.chkExpandSearchRange.Location = new System.Drawing.Point(15, 234);
            this.chkExpandSearchRange.Name = "chkExpandSearchRange";
            this.chkExpandSearchRange.Size = new System.Drawing.Size(134, 17);
            this.chkExpandSearchRange.TabIndex = 2;
            this.chkExpandSearchRange.Text = "Expand Search Range";
            this.chkExpandSearchRange.UseVisualStyleBackColor = true;
            this.chkExpandSearchRange.CheckedChanged += new System.EventHandler(this.chkExpandSearchRange_CheckedChanged);
            // 
            // lblHorizontally
            // 
            this.lblHorizontally.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblHorizontally.Enabled = false;
            this.lblHorizontally.Location = new System.Drawing.Point(33, 254);
            this.lblHorizontally.Name = "lblHorizontally";
            this.lblHorizontally.Size = new System.Drawing.Size(93, 18);
            this.lblHorizontally.TabIndex = 13;
            this.lblHorizontally.Text = "Horizontally:";
            this.lblHorizontally.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblVertically
            // 
            this.lblVertically.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblVertically.Enabled = false;
            this.lblVertically.Location = new System.Drawing.Point(33, 280);
            this.lblVertically.Name = "lblVertically";
            this.lblVertically.Size = new System.Drawing.Size(93, 18);
            this.lblVertically.TabIndex = 13;
            this.lblVertically.Text = "Vertically:";
            this.lblVertically.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtExpandHorizontally
            // 
            this.txtExpandHorizontally.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.txtExpandHorizontally.Enabled = false;
            this.txtExpandHorizontally.Location = new System.Drawing.Point(132, 254);
            this.txtExpandHorizontally.Name = "txtExpandHorizontally";
            this.txtExpandHorizontally.Size = new System.Drawing.Size(52, 20);
            this.txtExpandHorizontally.TabIndex = 3;
            this.txtExpandHorizontally.Leave += new System.EventHandler(this.txtExpandHorizontally_Leave);
            // 
            // txtExpandVertically
            // 
            this.txtExpandVertically.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.txtExpandVertically.Enabled = false;
            this.txtExpandVertically.Location = new System.Drawing.Point(132, 280);
            this.txtExpandVertically.Name = "txtExpandVertically";
            this.txtExpandVertically.Size = new System.Drawing.Size(52, 20);
            this.txtExpandVertically.TabIndex = 4;
            this.txtExpandVertically.Leave += new System.EventHandler(this.txtExpandVertically_Leave);
            // 
            // chkLevelsToSync
            // 
            this.chkLevelsToSync.AutoSize = true;
            this.chkLevelsToSync.Location = new System.Drawing.Point(15, 64);
            this.chkLevelsToSync.Name = "chkLevelsToSync";
            this.chkLevelsToSync.Size = new System.Drawing.Size(168, 17);
            this.chkLevelsToSync.TabIndex = 14;
            this.chkLevelsToSync.Text = "Source Model Levels to Sync:";
            this.chkLevelsToSync.UseVisualStyleBackColor = true;
            this.chkLevelsToSync.CheckedChanged += new System.EventHandler(this.chkLevelsToSync_CheckedChanged);
            // 
            // SyncXSForm
            // 
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(287, 350);
            this.Controls.Add(this.chkLevelsToSync);
            this.Controls.Add(this.txtExpandVertically);
            this.Controls.Add(this.txtExpandHorizontally);
            this.Controls.Add(this.chkExpandSearchRange);
            this.Controls.Add(this.chlLevels);
            this.Controls.Add(this.btnProcess);
            this.Controls.Add(this.cboSourceModel);
            this.Controls.Add(this.lblTargetModel);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lblVertically);
            this.Controls.Add(this.lblHorizontally);
            this.Controls.Add(this.label3);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(303, 388);
            this.Name = "SyncXSForm";
            this.Text = "Synchronize Cross Section Graphics";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SyncXSForm_FormClosing);
            this.Shown += new System.EventHandler(this.SyncXSForm_Shown);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Button btnProcess;
        public System.Windows.Forms.ComboBox cboSourceModel;
        private System.Windows.Forms.CheckedListBox chlLevels;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label lblTargetModel;
        private System.Windows.Forms.CheckBox chkExpandSearchRange;
        private System.Windows.Forms.Label lblHorizontally;
        private System.Windows.Forms.Label lblVertically;
        private System.Windows.Forms.TextBox txtExpandHorizontally;
        private System.Windows.Forms.TextBox txtExpandVertically;
        private System.Windows.Forms.CheckBox chkLevelsToSync;
    }
}
