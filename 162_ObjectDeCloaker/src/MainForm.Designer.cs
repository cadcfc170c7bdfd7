namespace ObjectDeCloaker
{
    partial class MainForm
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
            this.checkBoxLayer = new System.Windows.Forms.CheckBox();
            this.colorDialog1 = new System.Windows.Forms.ColorDialog();
            this.buttonColor = new System.Windows.Forms.Button();
            this.checkBoxColor = new System.Windows.Forms.CheckBox();
            this.checkBoxWeight = new System.Windows.Forms.CheckBox();
            this.buttonProcess = new System.Windows.Forms.Button();
            this.button3 = new System.Windows.Forms.Button();
            this.labelByLayer = new System.Windows.Forms.Label();
            this.pictureBoxColor = new System.Windows.Forms.PictureBox();
            this.buttonWeight = new System.Windows.Forms.Button();
            this.comboBoxLayer = new System.Windows.Forms.ComboBox();
            this.labelWeight = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxColor)).BeginInit();
            this.SuspendLayout();
            // 
            // checkBoxLayer
            // 
            this.checkBoxLayer.AutoSize = true;
            this.checkBoxLayer.Location = new System.Drawing.Point(12, 30);
            this.checkBoxLayer.Name = "checkBoxLayer";
            this.checkBoxLayer.Size = new System.Drawing.Size(126, 17);
            this.checkBoxLayer.TabIndex = 0;
            this.checkBoxLayer.Text = "Move entities to layer";
            this.checkBoxLayer.UseVisualStyleBackColor = true;
            this.checkBoxLayer.CheckedChanged += new System.EventHandler(this.checkBoxLayer_CheckedChanged);
            // 
            // buttonColor
            // 
            this.buttonColor.Enabled = false;
            this.buttonColor.Location = new System.Drawing.Point(164, 60);
            this.buttonColor.Name = "buttonColor";
            this.buttonColor.Size = new System.Drawing.Size(83, 23);
            this.buttonColor.TabIndex = 2;
            this.buttonColor.Text = "Select Color";
            this.buttonColor.UseVisualStyleBackColor = true;
            this.buttonColor.Click += new System.EventHandler(this.button1_Click);
            // 
            // checkBoxColor
            // 
            this.checkBoxColor.AutoSize = true;
            this.checkBoxColor.Location = new System.Drawing.Point(12, 66);
            this.checkBoxColor.Name = "checkBoxColor";
            this.checkBoxColor.Size = new System.Drawing.Size(120, 17);
            this.checkBoxColor.TabIndex = 3;
            this.checkBoxColor.Text = "Change entity color:";
            this.checkBoxColor.UseVisualStyleBackColor = true;
            this.checkBoxColor.CheckedChanged += new System.EventHandler(this.checkBoxColor_CheckedChanged);
            // 
            // checkBoxWeight
            // 
            this.checkBoxWeight.AutoSize = true;
            this.checkBoxWeight.Location = new System.Drawing.Point(12, 102);
            this.checkBoxWeight.Name = "checkBoxWeight";
            this.checkBoxWeight.Size = new System.Drawing.Size(128, 17);
            this.checkBoxWeight.TabIndex = 4;
            this.checkBoxWeight.Text = "Change entity weight:";
            this.checkBoxWeight.UseVisualStyleBackColor = true;
            this.checkBoxWeight.CheckedChanged += new System.EventHandler(this.checkBoxWeight_CheckedChanged);
            // 
            // buttonProcess
            // 
            this.buttonProcess.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonProcess.Location = new System.Drawing.Point(12, 174);
            this.buttonProcess.Name = "buttonProcess";
            this.buttonProcess.Size = new System.Drawing.Size(75, 23);
            this.buttonProcess.TabIndex = 7;
            this.buttonProcess.Text = "Process";
            this.buttonProcess.UseVisualStyleBackColor = true;
            // 
            // button3
            // 
            this.button3.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.button3.Location = new System.Drawing.Point(104, 176);
            this.button3.Name = "button3";
            this.button3.Size = new System.Drawing.Size(75, 23);
            this.button3.TabIndex = 8;
            this.button3.Text = "Cancel";
            this.button3.UseVisualStyleBackColor = true;
            // 
            // labelByLayer
            // 
            this.labelByLayer.AutoSize = true;
            this.labelByLayer.Location = new System.Drawing.Point(300, 65);
            this.labelByLayer.Name = "labelByLayer";
            this.labelByLayer.Size = new System.Drawing.Size(45, 13);
            this.labelByLayer.TabIndex = 9;
            this.labelByLayer.Text = "ByLayer";
            // 
            // pictureBoxColor
            // 
            this.pictureBoxColor.Location = new System.Drawing.Point(256, 60);
            this.pictureBoxColor.Name = "pictureBoxColor";
            this.pictureBoxColor.Size = new System.Drawing.Size(38, 23);
            this.pictureBoxColor.TabIndex = 10;
            this.pictureBoxColor.TabStop = false;
            // 
            // buttonWeight
            // 
            this.buttonWeight.Enabled = false;
            this.buttonWeight.Location = new System.Drawing.Point(164, 96);
            this.buttonWeight.Name = "buttonWeight";
            this.buttonWeight.Size = new System.Drawing.Size(83, 23);
            this.buttonWeight.TabIndex = 11;
            this.buttonWeight.Text = "Select Weight";
            this.buttonWeight.UseVisualStyleBackColor = true;
            this.buttonWeight.Click += new System.EventHandler(this.buttonWeight_Click);
            // 
            // comboBoxLayer
            // 
            this.comboBoxLayer.Enabled = false;
            this.comboBoxLayer.FormattingEnabled = true;
            this.comboBoxLayer.Location = new System.Drawing.Point(164, 26);
            this.comboBoxLayer.Name = "comboBoxLayer";
            this.comboBoxLayer.Size = new System.Drawing.Size(181, 21);
            this.comboBoxLayer.Sorted = true;
            this.comboBoxLayer.TabIndex = 12;
            // 
            // labelWeight
            // 
            this.labelWeight.AutoSize = true;
            this.labelWeight.Location = new System.Drawing.Point(253, 101);
            this.labelWeight.Name = "labelWeight";
            this.labelWeight.Size = new System.Drawing.Size(45, 13);
            this.labelWeight.TabIndex = 13;
            this.labelWeight.Text = "ByLayer";
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(461, 215);
            this.Controls.Add(this.labelWeight);
            this.Controls.Add(this.comboBoxLayer);
            this.Controls.Add(this.buttonWeight);
            this.Controls.Add(this.pictureBoxColor);
            this.Controls.Add(this.labelByLayer);
            this.Controls.Add(this.button3);
            this.Controls.Add(this.buttonProcess);
            this.Controls.Add(this.checkBoxWeight);
            this.Controls.Add(this.checkBoxColor);
            this.Controls.Add(this.buttonColor);
            this.Controls.Add(this.checkBoxLayer);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainForm";
            this.Text = "Entity DeCloaker";
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxColor)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        internal System.Windows.Forms.CheckBox checkBoxLayer;
        private System.Windows.Forms.ColorDialog colorDialog1;
        private System.Windows.Forms.Button buttonColor;
        internal System.Windows.Forms.CheckBox checkBoxColor;
        internal System.Windows.Forms.CheckBox checkBoxWeight;
        private System.Windows.Forms.Button buttonProcess;
        private System.Windows.Forms.Button button3;
        private System.Windows.Forms.Label labelByLayer;
        private System.Windows.Forms.PictureBox pictureBoxColor;
        private System.Windows.Forms.Button buttonWeight;
        internal System.Windows.Forms.ComboBox comboBoxLayer;
        private System.Windows.Forms.Label labelWeight;
    }
}
