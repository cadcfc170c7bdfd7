namespace CellSplatter
{
    partial class CellSplatterForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.labelCellLibrary = new System.Windows.Forms.Label();
            this.textBoxCellLibrary = new System.Windows.Forms.TextBox();
            this.buttonBrowse = new System.Windows.Forms.Button();
            this.labelCell = new System.Windows.Forms.Label();
            this.comboBoxCell = new System.Windows.Forms.ComboBox();
            this.labelQuantity = new System.Windows.Forms.Label();
            this.numericUpDownQuantity = new System.Windows.Forms.NumericUpDown();
            this.labelScale = new System.Windows.Forms.Label();
            this.numericUpDownScale = new System.Windows.Forms.NumericUpDown();
            this.checkBoxRandomScale = new System.Windows.Forms.CheckBox();
            this.labelMaximumScale = new System.Windows.Forms.Label();
            this.numericUpDownMaximumScale = new System.Windows.Forms.NumericUpDown();
            this.checkBoxRandomAngle = new System.Windows.Forms.CheckBox();
            this.buttonFence = new System.Windows.Forms.Button();
            this.buttonPlace = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownQuantity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownMaximumScale)).BeginInit();
            this.SuspendLayout();
            // labelCellLibrary
            this.labelCellLibrary.AutoSize = true;
            this.labelCellLibrary.Location = new System.Drawing.Point(12, 15);
            this.labelCellLibrary.Name = "labelCellLibrary";
            this.labelCellLibrary.Text = "Cell library:";
            // textBoxCellLibrary
            this.textBoxCellLibrary.Location = new System.Drawing.Point(100, 12);
            this.textBoxCellLibrary.Name = "textBoxCellLibrary";
            this.textBoxCellLibrary.ReadOnly = true;
            this.textBoxCellLibrary.Size = new System.Drawing.Size(230, 20);
            // buttonBrowse
            this.buttonBrowse.Location = new System.Drawing.Point(336, 10);
            this.buttonBrowse.Name = "buttonBrowse";
            this.buttonBrowse.Size = new System.Drawing.Size(30, 23);
            this.buttonBrowse.Text = "...";
            this.buttonBrowse.Click += new System.EventHandler(this.buttonBrowse_Click);
            // labelCell
            this.labelCell.AutoSize = true;
            this.labelCell.Location = new System.Drawing.Point(12, 42);
            this.labelCell.Name = "labelCell";
            this.labelCell.Text = "Cell:";
            // comboBoxCell
            this.comboBoxCell.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxCell.Location = new System.Drawing.Point(100, 39);
            this.comboBoxCell.Name = "comboBoxCell";
            this.comboBoxCell.Size = new System.Drawing.Size(266, 21);
            // labelQuantity
            this.labelQuantity.AutoSize = true;
            this.labelQuantity.Location = new System.Drawing.Point(12, 70);
            this.labelQuantity.Name = "labelQuantity";
            this.labelQuantity.Text = "Quantity:";
            // numericUpDownQuantity
            this.numericUpDownQuantity.Location = new System.Drawing.Point(100, 68);
            this.numericUpDownQuantity.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.numericUpDownQuantity.Name = "numericUpDownQuantity";
            this.numericUpDownQuantity.Size = new System.Drawing.Size(70, 20);
            this.numericUpDownQuantity.Value = new decimal(new int[] { 10, 0, 0, 0 });
            // labelScale
            this.labelScale.AutoSize = true;
            this.labelScale.Location = new System.Drawing.Point(12, 98);
            this.labelScale.Name = "labelScale";
            this.labelScale.Text = "Scale:";
            // numericUpDownScale
            this.numericUpDownScale.Location = new System.Drawing.Point(100, 96);
            this.numericUpDownScale.Maximum = new decimal(new int[] { 1000, 0, 0, 0 });
            this.numericUpDownScale.Name = "numericUpDownScale";
            this.numericUpDownScale.Size = new System.Drawing.Size(70, 20);
            this.numericUpDownScale.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // checkBoxRandomScale
            this.checkBoxRandomScale.AutoSize = true;
            this.checkBoxRandomScale.Location = new System.Drawing.Point(190, 97);
            this.checkBoxRandomScale.Name = "checkBoxRandomScale";
            this.checkBoxRandomScale.Text = "Random scale up to:";
            // labelMaximumScale
            this.labelMaximumScale.AutoSize = true;
            this.labelMaximumScale.Location = new System.Drawing.Point(12, 126);
            this.labelMaximumScale.Name = "labelMaximumScale";
            this.labelMaximumScale.Text = "Maximum scale:";
            // numericUpDownMaximumScale
            this.numericUpDownMaximumScale.Location = new System.Drawing.Point(100, 124);
            this.numericUpDownMaximumScale.Maximum = new decimal(new int[] { 1000, 0, 0, 0 });
            this.numericUpDownMaximumScale.Name = "numericUpDownMaximumScale";
            this.numericUpDownMaximumScale.Size = new System.Drawing.Size(70, 20);
            this.numericUpDownMaximumScale.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // checkBoxRandomAngle
            this.checkBoxRandomAngle.AutoSize = true;
            this.checkBoxRandomAngle.Location = new System.Drawing.Point(190, 125);
            this.checkBoxRandomAngle.Name = "checkBoxRandomAngle";
            this.checkBoxRandomAngle.Text = "Random angle";
            // buttonFence
            this.buttonFence.Location = new System.Drawing.Point(100, 158);
            this.buttonFence.Name = "buttonFence";
            this.buttonFence.Size = new System.Drawing.Size(130, 23);
            this.buttonFence.Text = "Splatter in Element";
            this.buttonFence.Click += new System.EventHandler(this.buttonFence_Click);
            // buttonPlace
            this.buttonPlace.Location = new System.Drawing.Point(236, 158);
            this.buttonPlace.Name = "buttonPlace";
            this.buttonPlace.Size = new System.Drawing.Size(130, 23);
            this.buttonPlace.Text = "Place Cells";
            this.buttonPlace.Click += new System.EventHandler(this.buttonPlace_Click);
            // CellSplatterForm
            this.ClientSize = new System.Drawing.Size(380, 195);
            this.Controls.Add(this.labelCellLibrary);
            this.Controls.Add(this.textBoxCellLibrary);
            this.Controls.Add(this.buttonBrowse);
            this.Controls.Add(this.labelCell);
            this.Controls.Add(this.comboBoxCell);
            this.Controls.Add(this.labelQuantity);
            this.Controls.Add(this.numericUpDownQuantity);
            this.Controls.Add(this.labelScale);
            this.Controls.Add(this.numericUpDownScale);
            this.Controls.Add(this.checkBoxRandomScale);
            this.Controls.Add(this.labelMaximumScale);
            this.Controls.Add(this.numericUpDownMaximumScale);
            this.Controls.Add(this.checkBoxRandomAngle);
            this.Controls.Add(this.buttonFence);
            this.Controls.Add(this.buttonPlace);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "CellSplatterForm";
            this.Text = "Cell Splatter";
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownQuantity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownMaximumScale)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label labelCellLibrary;
        internal System.Windows.Forms.TextBox textBoxCellLibrary;
        private System.Windows.Forms.Button buttonBrowse;
        private System.Windows.Forms.Label labelCell;
        internal System.Windows.Forms.ComboBox comboBoxCell;
        private System.Windows.Forms.Label labelQuantity;
        internal System.Windows.Forms.NumericUpDown numericUpDownQuantity;
        private System.Windows.Forms.Label labelScale;
        internal System.Windows.Forms.NumericUpDown numericUpDownScale;
        internal System.Windows.Forms.CheckBox checkBoxRandomScale;
        private System.Windows.Forms.Label labelMaximumScale;
        internal System.Windows.Forms.NumericUpDown numericUpDownMaximumScale;
        internal System.Windows.Forms.CheckBox checkBoxRandomAngle;
        private System.Windows.Forms.Button buttonFence;
        private System.Windows.Forms.Button buttonPlace;
    }
}
