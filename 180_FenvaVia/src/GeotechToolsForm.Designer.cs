namespace FenvaVia
{
    partial class GeoTechToolsForm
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
            this.label1 = new System.Windows.Forms.Label();
            this.textBoxXMLFile = new System.Windows.Forms.TextBox();
            this.buttonBrowse = new System.Windows.Forms.Button();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.label2 = new System.Windows.Forms.Label();
            this.checkBoxUseSurface = new System.Windows.Forms.CheckBox();
            this.checkBoxPlace2D = new System.Windows.Forms.CheckBox();
            this.checkBoxPlace3D = new System.Windows.Forms.CheckBox();
            this.checkboxGroupObjects = new System.Windows.Forms.CheckBox();
            this.buttonPlaceBorings = new System.Windows.Forms.Button();
            this.textBoxBlockScale = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.checkBoxSampleLines = new System.Windows.Forms.CheckBox();
            this.label4 = new System.Windows.Forms.Label();
            this.comboBoxSurface = new System.Windows.Forms.ComboBox();
            this.comboBoxAlignments = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.textBoxSampleLineLeft = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.textBoxSampleLineRight = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 28);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(48, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "XML File";
            // 
            // textBoxXMLFile
            // 
            this.textBoxXMLFile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxXMLFile.Enabled = false;
            this.textBoxXMLFile.Location = new System.Drawing.Point(12, 44);
            this.textBoxXMLFile.Name = "textBoxXMLFile";
            this.textBoxXMLFile.Size = new System.Drawing.Size(416, 20);
            this.textBoxXMLFile.TabIndex = 1;
            // 
            // buttonBrowse
            // 
            this.buttonBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonBrowse.Location = new System.Drawing.Point(434, 41);
            this.buttonBrowse.Name = "buttonBrowse";
            this.buttonBrowse.Size = new System.Drawing.Size(75, 23);
            this.buttonBrowse.TabIndex = 2;
            this.buttonBrowse.Text = "Browse";
            this.buttonBrowse.UseVisualStyleBackColor = true;
            this.buttonBrowse.Click += new System.EventHandler(this.buttonBrowse_Click);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 77);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(44, 13);
            this.label2.TabIndex = 4;
            this.label2.Text = "Surface";
            // 
            // checkBoxUseSurface
            // 
            this.checkBoxUseSurface.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.checkBoxUseSurface.AutoSize = true;
            this.checkBoxUseSurface.Enabled = false;
            this.checkBoxUseSurface.Location = new System.Drawing.Point(424, 96);
            this.checkBoxUseSurface.Name = "checkBoxUseSurface";
            this.checkBoxUseSurface.Size = new System.Drawing.Size(85, 17);
            this.checkBoxUseSurface.TabIndex = 5;
            this.checkBoxUseSurface.Text = "Use Surface";
            this.checkBoxUseSurface.UseVisualStyleBackColor = true;
            this.checkBoxUseSurface.CheckedChanged += new System.EventHandler(this.checkBoxUseSurface_CheckedChanged);
            // 
            // checkBoxPlace2D
            // 
            this.checkBoxPlace2D.AutoSize = true;
            this.checkBoxPlace2D.Location = new System.Drawing.Point(15, 138);
            this.checkBoxPlace2D.Name = "checkBoxPlace2D";
            this.checkBoxPlace2D.Size = new System.Drawing.Size(100, 17);
            this.checkBoxPlace2D.TabIndex = 6;
            this.checkBoxPlace2D.Text = "Place 2D Block";
            this.checkBoxPlace2D.UseVisualStyleBackColor = true;
            this.checkBoxPlace2D.CheckedChanged += new System.EventHandler(this.checkBoxPlace2D_CheckedChanged);
            // 
            // checkBoxPlace3D
            // 
            this.checkBoxPlace3D.AutoSize = true;
            this.checkBoxPlace3D.Location = new System.Drawing.Point(146, 138);
            this.checkBoxPlace3D.Name = "checkBoxPlace3D";
            this.checkBoxPlace3D.Size = new System.Drawing.Size(100, 17);
            this.checkBoxPlace3D.TabIndex = 7;
            this.checkBoxPlace3D.Text = "Place 3D Block";
            this.checkBoxPlace3D.UseVisualStyleBackColor = true;
            this.checkBoxPlace3D.CheckedChanged += new System.EventHandler(this.checkBoxPlace3D_CheckedChanged);
            // 
            // checkboxGroupObjects
            // 
            this.checkboxGroupObjects.AutoSize = true;
            this.checkboxGroupObjects.Enabled = false;
            this.checkboxGroupObjects.Location = new System.Drawing.Point(415, 138);
            this.checkboxGroupObjects.Name = "checkboxGroupObjects";
            this.checkboxGroupObjects.Size = new System.Drawing.Size(94, 17);
            this.checkboxGroupObjects.TabIndex = 8;
            this.checkboxGroupObjects.Text = "Group Objects";
            this.checkboxGroupObjects.UseVisualStyleBackColor = true;
            // 
            // buttonPlaceBorings
            // 
            this.buttonPlaceBorings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonPlaceBorings.Enabled = false;
            this.buttonPlaceBorings.Location = new System.Drawing.Point(218, 216);
            this.buttonPlaceBorings.Name = "buttonPlaceBorings";
            this.buttonPlaceBorings.Size = new System.Drawing.Size(127, 23);
            this.buttonPlaceBorings.TabIndex = 9;
            this.buttonPlaceBorings.Text = "Place Boring Data";
            this.buttonPlaceBorings.UseVisualStyleBackColor = true;
            this.buttonPlaceBorings.Click += new System.EventHandler(this.buttonPlaceBorings_Click);
            // 
            // textBoxBlockScale
            // 
            this.textBoxBlockScale.Location = new System.Drawing.Point(12, 186);
            this.textBoxBlockScale.Name = "textBoxBlockScale";
            this.textBoxBlockScale.Size = new System.Drawing.Size(93, 20);
            this.textBoxBlockScale.TabIndex = 10;
            this.textBoxBlockScale.Text = "2.5";
            this.textBoxBlockScale.TextChanged += new System.EventHandler(this.textBoxBlockScale_TextChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(12, 168);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(64, 13);
            this.label3.TabIndex = 11;
            this.label3.Text = "Block Scale";
            // 
            // checkBoxSampleLines
            // 
            this.checkBoxSampleLines.AutoSize = true;
            this.checkBoxSampleLines.Enabled = false;
            this.checkBoxSampleLines.Location = new System.Drawing.Point(267, 138);
            this.checkBoxSampleLines.Name = "checkBoxSampleLines";
            this.checkBoxSampleLines.Size = new System.Drawing.Size(119, 17);
            this.checkBoxSampleLines.TabIndex = 12;
            this.checkBoxSampleLines.Text = "Place Sample Lines";
            this.checkBoxSampleLines.UseVisualStyleBackColor = true;
            this.checkBoxSampleLines.CheckedChanged += new System.EventHandler(this.checkBoxSampleLines_CheckedChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(141, 167);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(114, 13);
            this.label4.TabIndex = 14;
            this.label4.Text = "Sample Line Alignment";
            this.label4.Visible = false;
            // 
            // comboBoxSurface
            // 
            this.comboBoxSurface.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxSurface.Enabled = false;
            this.comboBoxSurface.FormattingEnabled = true;
            this.comboBoxSurface.Location = new System.Drawing.Point(12, 94);
            this.comboBoxSurface.Name = "comboBoxSurface";
            this.comboBoxSurface.Size = new System.Drawing.Size(406, 21);
            this.comboBoxSurface.TabIndex = 3;
            this.comboBoxSurface.SelectedIndexChanged += new System.EventHandler(this.comboBoxSurface_SelectedIndexChanged);
            // 
            // comboBoxAlignments
            // 
            this.comboBoxAlignments.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxAlignments.Enabled = false;
            this.comboBoxAlignments.FormattingEnabled = true;
            this.comboBoxAlignments.Items.AddRange(new object[] {
            "None Selected"});
            this.comboBoxAlignments.Location = new System.Drawing.Point(144, 186);
            this.comboBoxAlignments.Name = "comboBoxAlignments";
            this.comboBoxAlignments.Size = new System.Drawing.Size(201, 21);
            this.comboBoxAlignments.TabIndex = 15;
            this.comboBoxAlignments.SelectedIndexChanged += new System.EventHandler(this.comboBoxAlignments_SelectedIndexChanged);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(363, 168);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(63, 13);
            this.label5.TabIndex = 17;
            this.label5.Text = "Sample Left";
            this.label5.Visible = false;
            // 
            // textBoxSampleLineLeft
            // 
            this.textBoxSampleLineLeft.Enabled = false;
            this.textBoxSampleLineLeft.Location = new System.Drawing.Point(363, 186);
            this.textBoxSampleLineLeft.Name = "textBoxSampleLineLeft";
            this.textBoxSampleLineLeft.Size = new System.Drawing.Size(65, 20);
            this.textBoxSampleLineLeft.TabIndex = 16;
            this.textBoxSampleLineLeft.Text = "100";
            this.textBoxSampleLineLeft.TextChanged += new System.EventHandler(this.textBoxSampleLineLeft_TextChanged);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(444, 168);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(70, 13);
            this.label6.TabIndex = 19;
            this.label6.Text = "Sample Right";
            this.label6.Visible = false;
            // 
            // textBoxSampleLineRight
            // 
            this.textBoxSampleLineRight.Enabled = false;
            this.textBoxSampleLineRight.Location = new System.Drawing.Point(444, 186);
            this.textBoxSampleLineRight.Name = "textBoxSampleLineRight";
            this.textBoxSampleLineRight.Size = new System.Drawing.Size(65, 20);
            this.textBoxSampleLineRight.TabIndex = 18;
            this.textBoxSampleLineRight.Text = "100";
            this.textBoxSampleLineRight.TextChanged += new System.EventHandler(this.textBoxSampleLineRight_TextChanged);
            // 
            // GeoTechToolsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(537, 249);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.textBoxSampleLineRight);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.textBoxSampleLineLeft);
            this.Controls.Add(this.comboBoxAlignments);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.checkBoxSampleLines);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.textBoxBlockScale);
            this.Controls.Add(this.buttonPlaceBorings);
            this.Controls.Add(this.checkboxGroupObjects);
            this.Controls.Add(this.checkBoxPlace3D);
            this.Controls.Add(this.checkBoxPlace2D);
            this.Controls.Add(this.checkBoxUseSurface);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.comboBoxSurface);
            this.Controls.Add(this.buttonBrowse);
            this.Controls.Add(this.textBoxXMLFile);
            this.Controls.Add(this.label1);
            this.MaximumSize = new System.Drawing.Size(553, 288);
            this.MinimumSize = new System.Drawing.Size(553, 288);

            this.Name = "GeoTechToolsForm";
            this.Text = "Place Borehole";
            this.Load += new System.EventHandler(this.GeoTechToolsForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox textBoxXMLFile;
        private System.Windows.Forms.Button buttonBrowse;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox checkBoxUseSurface;
        private System.Windows.Forms.CheckBox checkBoxPlace2D;
        private System.Windows.Forms.CheckBox checkBoxPlace3D;
        private System.Windows.Forms.CheckBox checkboxGroupObjects;
        private System.Windows.Forms.Button buttonPlaceBorings;
        private System.Windows.Forms.TextBox textBoxBlockScale;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox checkBoxSampleLines;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ComboBox comboBoxSurface;
        private System.Windows.Forms.ComboBox comboBoxAlignments;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox textBoxSampleLineLeft;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox textBoxSampleLineRight;
        #endregion
    }
}
