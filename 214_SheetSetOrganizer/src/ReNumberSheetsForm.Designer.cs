using System.Collections.Generic;
using PELTELIN.CADD.Civil3D.Core;

namespace SheetSetOrganizer
{
    partial class ReNumberSheetsForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReNumberSheetsForm));
            lblNumberSheets = new System.Windows.Forms.Label();
            label1 = new System.Windows.Forms.Label();
            label2 = new System.Windows.Forms.Label();
            label3 = new System.Windows.Forms.Label();
            numericUpDownStarting = new System.Windows.Forms.NumericUpDown();
            numericUpDownIncrement = new System.Windows.Forms.NumericUpDown();
            label4 = new System.Windows.Forms.Label();
            txtExampleFormat = new System.Windows.Forms.TextBox();
            btnCancel = new System.Windows.Forms.Button();
            txtNumSheets = new System.Windows.Forms.TextBox();
            groupBox1 = new System.Windows.Forms.GroupBox();
            txtSheetSetFilePath = new System.Windows.Forms.TextBox();
            txtComponentName = new System.Windows.Forms.TextBox();
            label7 = new System.Windows.Forms.Label();
            label5 = new System.Windows.Forms.Label();
            txtPrefix = new System.Windows.Forms.TextBox();
            groupBox2 = new System.Windows.Forms.GroupBox();
            txtSuffix = new System.Windows.Forms.TextBox();
            label6 = new System.Windows.Forms.Label();
            btnReNumber = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)numericUpDownStarting).BeginInit();
            ((System.ComponentModel.ISupportInitialize)numericUpDownIncrement).BeginInit();
            groupBox1.SuspendLayout();
            groupBox2.SuspendLayout();
            SuspendLayout();
            // 
            // lblNumberSheets
            // 
            lblNumberSheets.AutoSize = true;
            lblNumberSheets.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            lblNumberSheets.Location = new System.Drawing.Point(6, 16);
            lblNumberSheets.Name = "lblNumberSheets";
            lblNumberSheets.Size = new System.Drawing.Size(73, 13);
            lblNumberSheets.TabIndex = 0;
            lblNumberSheets.Text = "# of Sheets";
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label1.Location = new System.Drawing.Point(6, 16);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(39, 13);
            label1.TabIndex = 1;
            label1.Text = "Prefix";
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label2.Location = new System.Drawing.Point(97, 16);
            label2.Name = "label2";
            label2.Size = new System.Drawing.Size(98, 13);
            label2.TabIndex = 2;
            label2.Text = "Starting Number";
            // 
            // label3
            // 
            label3.AutoSize = true;
            label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label3.Location = new System.Drawing.Point(222, 16);
            label3.Name = "label3";
            label3.Size = new System.Drawing.Size(93, 13);
            label3.TabIndex = 3;
            label3.Text = "Step Increment";
            // 
            // numericUpDownStarting
            // 
            numericUpDownStarting.Location = new System.Drawing.Point(100, 33);
            numericUpDownStarting.Maximum = new decimal(new int[] { 1000, 0, 0, 0 });
            numericUpDownStarting.Name = "numericUpDownStarting";
            numericUpDownStarting.Size = new System.Drawing.Size(45, 20);
            numericUpDownStarting.TabIndex = 2;
            numericUpDownStarting.Value = new decimal(new int[] { 1, 0, 0, 0 });
            numericUpDownStarting.ValueChanged += numericUpDownStarting_ValueChanged;
            // 
            // numericUpDownIncrement
            // 
            numericUpDownIncrement.Location = new System.Drawing.Point(225, 33);
            numericUpDownIncrement.Name = "numericUpDownIncrement";
            numericUpDownIncrement.Size = new System.Drawing.Size(45, 20);
            numericUpDownIncrement.TabIndex = 3;
            numericUpDownIncrement.Value = new decimal(new int[] { 1, 0, 0, 0 });
            numericUpDownIncrement.ValueChanged += numericUpDownIncrement_ValueChanged;
            // 
            // label4
            // 
            label4.AutoSize = true;
            label4.Location = new System.Drawing.Point(30, 67);
            label4.Name = "label4";
            label4.Size = new System.Drawing.Size(85, 13);
            label4.TabIndex = 8;
            label4.Text = "Example Format:";
            // 
            // txtExampleFormat
            // 
            txtExampleFormat.Location = new System.Drawing.Point(121, 64);
            txtExampleFormat.Name = "txtExampleFormat";
            txtExampleFormat.ReadOnly = true;
            txtExampleFormat.Size = new System.Drawing.Size(250, 20);
            txtExampleFormat.TabIndex = 9;
            txtExampleFormat.TabStop = false;
            // 
            // btnCancel
            // 
            btnCancel.Image = Properties.Resources.cancel;
            btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            btnCancel.Location = new System.Drawing.Point(332, 214);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(80, 25);
            btnCancel.TabIndex = 4;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // 
            // txtNumSheets
            // 
            txtNumSheets.Location = new System.Drawing.Point(9, 32);
            txtNumSheets.Name = "txtNumSheets";
            txtNumSheets.ReadOnly = true;
            txtNumSheets.Size = new System.Drawing.Size(50, 20);
            txtNumSheets.TabIndex = 12;
            txtNumSheets.TabStop = false;
            // 
            // groupBox1
            // 
            groupBox1.Controls.Add(txtSheetSetFilePath);
            groupBox1.Controls.Add(txtComponentName);
            groupBox1.Controls.Add(label7);
            groupBox1.Controls.Add(label5);
            groupBox1.Controls.Add(txtNumSheets);
            groupBox1.Controls.Add(lblNumberSheets);
            groupBox1.Location = new System.Drawing.Point(12, 12);
            groupBox1.Name = "groupBox1";
            groupBox1.Size = new System.Drawing.Size(400, 100);
            groupBox1.TabIndex = 1;
            groupBox1.TabStop = false;
            groupBox1.Text = "Selected Sheets Information";
            // 
            // txtSheetSetFilePath
            // 
            txtSheetSetFilePath.Location = new System.Drawing.Point(9, 71);
            txtSheetSetFilePath.Name = "txtSheetSetFilePath";
            txtSheetSetFilePath.ReadOnly = true;
            txtSheetSetFilePath.Size = new System.Drawing.Size(385, 20);
            txtSheetSetFilePath.TabIndex = 18;
            txtSheetSetFilePath.TabStop = false;
            // 
            // txtComponentName
            // 
            txtComponentName.Location = new System.Drawing.Point(100, 32);
            txtComponentName.Name = "txtComponentName";
            txtComponentName.ReadOnly = true;
            txtComponentName.Size = new System.Drawing.Size(294, 20);
            txtComponentName.TabIndex = 16;
            txtComponentName.TabStop = false;
            // 
            // label7
            // 
            label7.AutoSize = true;
            label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label7.Location = new System.Drawing.Point(97, 16);
            label7.Name = "label7";
            label7.Size = new System.Drawing.Size(106, 13);
            label7.TabIndex = 15;
            label7.Text = "Component Name";
            // 
            // label5
            // 
            label5.AutoSize = true;
            label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label5.Location = new System.Drawing.Point(6, 55);
            label5.Name = "label5";
            label5.Size = new System.Drawing.Size(113, 13);
            label5.TabIndex = 13;
            label5.Text = "SheetSet File Path";
            // 
            // txtPrefix
            // 
            txtPrefix.Location = new System.Drawing.Point(9, 32);
            txtPrefix.Name = "txtPrefix";
            txtPrefix.Size = new System.Drawing.Size(40, 20);
            txtPrefix.TabIndex = 1;
            txtPrefix.TextChanged += txtPrefix_TextChanged;
            // 
            // groupBox2
            // 
            groupBox2.Controls.Add(txtSuffix);
            groupBox2.Controls.Add(label6);
            groupBox2.Controls.Add(numericUpDownStarting);
            groupBox2.Controls.Add(txtPrefix);
            groupBox2.Controls.Add(label1);
            groupBox2.Controls.Add(label2);
            groupBox2.Controls.Add(txtExampleFormat);
            groupBox2.Controls.Add(label4);
            groupBox2.Controls.Add(label3);
            groupBox2.Controls.Add(numericUpDownIncrement);
            groupBox2.Location = new System.Drawing.Point(12, 118);
            groupBox2.Name = "groupBox2";
            groupBox2.Size = new System.Drawing.Size(400, 90);
            groupBox2.TabIndex = 2;
            groupBox2.TabStop = false;
            groupBox2.Text = "Re-Numbering Format";
            // 
            // txtSuffix
            // 
            txtSuffix.Location = new System.Drawing.Point(350, 32);
            txtSuffix.Name = "txtSuffix";
            txtSuffix.Size = new System.Drawing.Size(40, 20);
            txtSuffix.TabIndex = 4;
            txtSuffix.TextChanged += txtSuffix_TextChanged;
            // 
            // label6
            // 
            label6.AutoSize = true;
            label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label6.Location = new System.Drawing.Point(347, 16);
            label6.Name = "label6";
            label6.Size = new System.Drawing.Size(39, 13);
            label6.TabIndex = 11;
            label6.Text = "Suffix";
            // 
            // btnReNumber
            // 
            btnReNumber.Image = Properties.Resources.accept;
            btnReNumber.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            btnReNumber.Location = new System.Drawing.Point(236, 214);
            btnReNumber.Name = "btnReNumber";
            btnReNumber.Size = new System.Drawing.Size(90, 25);
            btnReNumber.TabIndex = 3;
            btnReNumber.Text = "Re-Number";
            btnReNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            btnReNumber.UseVisualStyleBackColor = true;
            btnReNumber.Click += btnReNumber_Click;
            // 
            // ReNumberSheetsForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(423, 247);
            Controls.Add(groupBox2);
            Controls.Add(groupBox1);
            Controls.Add(btnReNumber);
            Controls.Add(btnCancel);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            MaximizeBox = false;
            Name = "ReNumberSheetsForm";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Re-Number Sheets";
            Load += ReNumberSheetsForm_Load;
            ((System.ComponentModel.ISupportInitialize)numericUpDownStarting).EndInit();
            ((System.ComponentModel.ISupportInitialize)numericUpDownIncrement).EndInit();
            groupBox1.ResumeLayout(false);
            groupBox1.PerformLayout();
            groupBox2.ResumeLayout(false);
            groupBox2.PerformLayout();
            ResumeLayout(false);
        }

        #endregion
        private System.Windows.Forms.Label lblNumberSheets;

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.NumericUpDown numericUpDownStarting;
        private System.Windows.Forms.NumericUpDown numericUpDownIncrement;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtExampleFormat;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnReNumber;
        private List<ECSO_SheetData> selectedSheetDataList = new List<ECSO_SheetData>();
        private System.Windows.Forms.TextBox txtNumSheets;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtSheetSetFilePath;
        private System.Windows.Forms.TextBox txtComponentName;
        private System.Windows.Forms.TextBox txtPrefix;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.TextBox txtSuffix;
        private System.Windows.Forms.Label label6;
        private string dstFilePath = "";
        private string componentName = "";
        private int numRows = 0;
    }
}
