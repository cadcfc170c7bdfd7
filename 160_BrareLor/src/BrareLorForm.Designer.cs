using System.Windows.Forms;

namespace BrareLor {
    partial class BrareLorForm {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BrareLorForm));
            this.labelOutfallInfo = new System.Windows.Forms.Label();
            this.textBoxOutfallInfo = new System.Windows.Forms.TextBox();
            this.labelDescription = new System.Windows.Forms.Label();
            this.textBoxDescription = new System.Windows.Forms.TextBox();
            this.textBoxDrainageArea = new System.Windows.Forms.TextBox();
            this.labelDrainageArea = new System.Windows.Forms.Label();
            this.textBoxReceivingWater = new System.Windows.Forms.TextBox();
            this.labelReceivingWater = new System.Windows.Forms.Label();
            this.labelAlignment = new System.Windows.Forms.Label();
            this.comboBoxAlignment = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // labelOutfallInfo
            // 
            this.labelOutfallInfo.AutoSize = true;
            this.labelOutfallInfo.Location = new System.Drawing.Point(13, 35);
            this.labelOutfallInfo.Name = "labelOutfallInfo";
            this.labelOutfallInfo.Size = new System.Drawing.Size(58, 13);
            this.labelOutfallInfo.TabIndex = 0;
            this.labelOutfallInfo.Text = "Outfall Info";
            // 
            // textBoxOutfallInfo
            // 
            this.textBoxOutfallInfo.Location = new System.Drawing.Point(106, 32);
            this.textBoxOutfallInfo.Name = "textBoxOutfallInfo";
            this.textBoxOutfallInfo.Size = new System.Drawing.Size(177, 20);
            this.textBoxOutfallInfo.TabIndex = 1;
            // 
            // labelDescription
            // 
            this.labelDescription.AutoSize = true;
            this.labelDescription.Location = new System.Drawing.Point(13, 76);
            this.labelDescription.Name = "labelDescription";
            this.labelDescription.Size = new System.Drawing.Size(60, 13);
            this.labelDescription.TabIndex = 2;
            this.labelDescription.Text = "Description";
            // 
            // textBoxDescription
            // 
            this.textBoxDescription.Location = new System.Drawing.Point(106, 74);
            this.textBoxDescription.Name = "textBoxDescription";
            this.textBoxDescription.Size = new System.Drawing.Size(177, 20);
            this.textBoxDescription.TabIndex = 3;
            // 
            // textBoxDrainageArea
            // 
            this.textBoxDrainageArea.Location = new System.Drawing.Point(106, 116);
            this.textBoxDrainageArea.Name = "textBoxDrainageArea";
            this.textBoxDrainageArea.Size = new System.Drawing.Size(177, 20);
            this.textBoxDrainageArea.TabIndex = 5;
            // 
            // labelDrainageArea
            // 
            this.labelDrainageArea.AutoSize = true;
            this.labelDrainageArea.Location = new System.Drawing.Point(13, 118);
            this.labelDrainageArea.Name = "labelDrainageArea";
            this.labelDrainageArea.Size = new System.Drawing.Size(75, 13);
            this.labelDrainageArea.TabIndex = 4;
            this.labelDrainageArea.Text = "Drainage Area";
            // 
            // textBoxReceivingWater
            // 
            this.textBoxReceivingWater.Location = new System.Drawing.Point(106, 158);
            this.textBoxReceivingWater.Name = "textBoxReceivingWater";
            this.textBoxReceivingWater.Size = new System.Drawing.Size(177, 20);
            this.textBoxReceivingWater.TabIndex = 7;
            // 
            // labelReceivingWater
            // 
            this.labelReceivingWater.AutoSize = true;
            this.labelReceivingWater.Location = new System.Drawing.Point(12, 160);
            this.labelReceivingWater.Name = "labelReceivingWater";
            this.labelReceivingWater.Size = new System.Drawing.Size(87, 13);
            this.labelReceivingWater.TabIndex = 6;
            this.labelReceivingWater.Text = "Receiving Water";
            // 
            // labelAlignment
            // 
            this.labelAlignment.AutoSize = true;
            this.labelAlignment.Location = new System.Drawing.Point(13, 203);
            this.labelAlignment.Name = "labelAlignment";
            this.labelAlignment.Size = new System.Drawing.Size(53, 13);
            this.labelAlignment.TabIndex = 8;
            this.labelAlignment.Text = "Alignment";
            // 
            // comboBoxAlignment
            // 
            this.comboBoxAlignment.FormattingEnabled = true;
            this.comboBoxAlignment.Location = new System.Drawing.Point(106, 200);
            this.comboBoxAlignment.Name = "comboBoxAlignment";
            this.comboBoxAlignment.Size = new System.Drawing.Size(177, 21);
            this.comboBoxAlignment.TabIndex = 9;
            // 
            // FormMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(300, 235);
            this.Controls.Add(this.comboBoxAlignment);
            this.Controls.Add(this.labelAlignment);
            this.Controls.Add(this.textBoxReceivingWater);
            this.Controls.Add(this.labelReceivingWater);
            this.Controls.Add(this.textBoxDrainageArea);
            this.Controls.Add(this.labelDrainageArea);
            this.Controls.Add(this.textBoxDescription);
            this.Controls.Add(this.labelDescription);
            this.Controls.Add(this.textBoxOutfallInfo);
            this.Controls.Add(this.labelOutfallInfo);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormMain";
            this.Text = "PELTELIN Drainage Outfall";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormMain_FormClosing);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label labelOutfallInfo;
        private System.Windows.Forms.TextBox textBoxOutfallInfo;
        private System.Windows.Forms.Label labelDescription;
        private System.Windows.Forms.TextBox textBoxDescription;
        private System.Windows.Forms.TextBox textBoxDrainageArea;
        private System.Windows.Forms.Label labelDrainageArea;
        private System.Windows.Forms.TextBox textBoxReceivingWater;
        private System.Windows.Forms.Label labelReceivingWater;
        private System.Windows.Forms.Label labelAlignment;
        private System.Windows.Forms.ComboBox comboBoxAlignment;
    }

}
