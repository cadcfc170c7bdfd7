namespace MileRix
{
    using Bentley.MstnPlatformNET.WinForms;

    partial class ShapeSelectionForm : Adapter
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
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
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
            this.type_Combobox = new System.Windows.Forms.ComboBox();
            this.name_Combobox = new System.Windows.Forms.ComboBox();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadAISCTableToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aISCToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.comboBox3 = new System.Windows.Forms.ComboBox();
            this.comboBox4 = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.pb_Shapes = new System.Windows.Forms.PictureBox();
            this.lbl_ShapeName = new System.Windows.Forms.Label();
            this.chkbox_DoubleAngle = new System.Windows.Forms.CheckBox();
            this.menuStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pb_Shapes)).BeginInit();
            this.SuspendLayout();
            // 
            // type_Combobox
            // 
            this.type_Combobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.type_Combobox.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.type_Combobox.FormattingEnabled = true;
            this.type_Combobox.Location = new System.Drawing.Point(194, 32);
            this.type_Combobox.Name = "type_Combobox";
            this.type_Combobox.Size = new System.Drawing.Size(64, 24);
            this.type_Combobox.TabIndex = 0;
            this.type_Combobox.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
            // 
            // name_Combobox
            // 
            this.name_Combobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.name_Combobox.Enabled = false;
            this.name_Combobox.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.name_Combobox.FormattingEnabled = true;
            this.name_Combobox.Location = new System.Drawing.Point(16, 91);
            this.name_Combobox.Name = "name_Combobox";
            this.name_Combobox.Size = new System.Drawing.Size(62, 24);
            this.name_Combobox.TabIndex = 1;
            this.name_Combobox.SelectedIndexChanged += new System.EventHandler(this.firstNumber_SelectedIndexChanged);
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.helpToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(356, 24);
            this.menuStrip1.TabIndex = 3;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.loadAISCTableToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "File";
            // 
            // loadAISCTableToolStripMenuItem
            // 
            this.loadAISCTableToolStripMenuItem.Name = "loadAISCTableToolStripMenuItem";
            this.loadAISCTableToolStripMenuItem.Size = new System.Drawing.Size(158, 22);
            this.loadAISCTableToolStripMenuItem.Text = "Load AISC Table";
            this.loadAISCTableToolStripMenuItem.Click += new System.EventHandler(this.loadAISCTableToolStripMenuItem_Click);
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aISCToolStripMenuItem});
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
            this.helpToolStripMenuItem.Text = "Help";
            // 
            // aISCToolStripMenuItem
            // 
            this.aISCToolStripMenuItem.Name = "aISCToolStripMenuItem";
            this.aISCToolStripMenuItem.Size = new System.Drawing.Size(228, 22);
            this.aISCToolStripMenuItem.Text = "AISC Structural Detailing Tool";
            this.aISCToolStripMenuItem.Click += new System.EventHandler(this.aISCToolStripMenuItem_Click);
            // 
            // comboBox3
            // 
            this.comboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox3.Enabled = false;
            this.comboBox3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.comboBox3.FormattingEnabled = true;
            this.comboBox3.Location = new System.Drawing.Point(106, 91);
            this.comboBox3.Name = "comboBox3";
            this.comboBox3.Size = new System.Drawing.Size(62, 24);
            this.comboBox3.TabIndex = 2;
            this.comboBox3.SelectedIndexChanged += new System.EventHandler(this.comboBox3_SelectedIndexChanged);
            // 
            // comboBox4
            // 
            this.comboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox4.Enabled = false;
            this.comboBox4.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.comboBox4.FormattingEnabled = true;
            this.comboBox4.Location = new System.Drawing.Point(196, 91);
            this.comboBox4.Name = "comboBox4";
            this.comboBox4.Size = new System.Drawing.Size(62, 24);
            this.comboBox4.TabIndex = 9;
            this.comboBox4.SelectedIndexChanged += new System.EventHandler(this.comboBox4_SelectedIndexChanged);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Enabled = false;
            this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label6.Location = new System.Drawing.Point(84, 94);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(16, 16);
            this.label6.TabIndex = 11;
            this.label6.Text = "X";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Enabled = false;
            this.label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label7.Location = new System.Drawing.Point(174, 94);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(16, 16);
            this.label7.TabIndex = 12;
            this.label7.Text = "X";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(15, 31);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(161, 25);
            this.label1.TabIndex = 13;
            this.label1.Text = "Select a shape:";
            // 
            // pb_Shapes
            // 
            this.pb_Shapes.Location = new System.Drawing.Point(270, 32);
            this.pb_Shapes.Name = "pb_Shapes";
            this.pb_Shapes.Size = new System.Drawing.Size(71, 83);
            this.pb_Shapes.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pb_Shapes.TabIndex = 14;
            this.pb_Shapes.TabStop = false;
            // 
            // lbl_ShapeName
            // 
            this.lbl_ShapeName.AutoSize = true;
            this.lbl_ShapeName.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_ShapeName.Location = new System.Drawing.Point(16, 68);
            this.lbl_ShapeName.Name = "lbl_ShapeName";
            this.lbl_ShapeName.Size = new System.Drawing.Size(0, 18);
            this.lbl_ShapeName.TabIndex = 15;
            // 
            // chkbox_DoubleAngle
            // 
            this.chkbox_DoubleAngle.AutoSize = true;
            this.chkbox_DoubleAngle.Location = new System.Drawing.Point(119, 68);
            this.chkbox_DoubleAngle.Name = "chkbox_DoubleAngle";
            this.chkbox_DoubleAngle.Size = new System.Drawing.Size(60, 17);
            this.chkbox_DoubleAngle.TabIndex = 16;
            this.chkbox_DoubleAngle.Text = "Double";
            this.chkbox_DoubleAngle.UseVisualStyleBackColor = true;
            this.chkbox_DoubleAngle.Visible = false;
            this.chkbox_DoubleAngle.CheckedChanged += new System.EventHandler(this.chkbox_DoubleAngle_CheckedChanged);
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(356, 127);
            this.Controls.Add(this.chkbox_DoubleAngle);
            this.Controls.Add(this.lbl_ShapeName);
            this.Controls.Add(this.pb_Shapes);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.comboBox4);
            this.Controls.Add(this.comboBox3);
            this.Controls.Add(this.name_Combobox);
            this.Controls.Add(this.type_Combobox);
            this.Controls.Add(this.menuStrip1);
            this.MainMenuStrip = this.menuStrip1;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form1";
            this.ShowInTaskbar = false;
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.ShapeSelectionForm_FormClosed);
            this.Load += new System.EventHandler(this.ShapeSelectionForm_Load);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pb_Shapes)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ComboBox type_Combobox;
        private System.Windows.Forms.ComboBox name_Combobox;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadAISCTableToolStripMenuItem;
        private System.Windows.Forms.ComboBox comboBox3;
        private System.Windows.Forms.ComboBox comboBox4;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aISCToolStripMenuItem;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.PictureBox pb_Shapes;
        private System.Windows.Forms.Label lbl_ShapeName;
        private System.Windows.Forms.CheckBox chkbox_DoubleAngle;
    }
}
