namespace MDLAddinKeyin
{
    partial class MainForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.labelLength = new System.Windows.Forms.Label();
            this.textBoxLength = new System.Windows.Forms.TextBox();
            this.checkBoxArcs = new System.Windows.Forms.CheckBox();
            this.checkBoxLines = new System.Windows.Forms.CheckBox();
            this.checkBoxLineStrings = new System.Windows.Forms.CheckBox();
            this.checkBoxPoints = new System.Windows.Forms.CheckBox();
            this.buttonDelete = new System.Windows.Forms.Button();
            this.buttonClose = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labelLength
            // 
            this.labelLength.AutoSize = true;
            this.labelLength.Location = new System.Drawing.Point(12, 15);
            this.labelLength.Name = "labelLength";
            this.labelLength.Size = new System.Drawing.Size(90, 13);
            this.labelLength.Text = "Minimum length:";
            // 
            // textBoxLength
            // 
            this.textBoxLength.Location = new System.Drawing.Point(110, 12);
            this.textBoxLength.Name = "textBoxLength";
            this.textBoxLength.Size = new System.Drawing.Size(100, 20);
            this.textBoxLength.TabIndex = 0;
            // 
            // checkBoxArcs
            // 
            this.checkBoxArcs.AutoSize = true;
            this.checkBoxArcs.Location = new System.Drawing.Point(15, 45);
            this.checkBoxArcs.Name = "checkBoxArcs";
            this.checkBoxArcs.TabIndex = 1;
            this.checkBoxArcs.Text = "Arcs";
            // 
            // checkBoxLines
            // 
            this.checkBoxLines.AutoSize = true;
            this.checkBoxLines.Location = new System.Drawing.Point(15, 68);
            this.checkBoxLines.Name = "checkBoxLines";
            this.checkBoxLines.TabIndex = 2;
            this.checkBoxLines.Text = "Lines";
            // 
            // checkBoxLineStrings
            // 
            this.checkBoxLineStrings.AutoSize = true;
            this.checkBoxLineStrings.Location = new System.Drawing.Point(15, 91);
            this.checkBoxLineStrings.Name = "checkBoxLineStrings";
            this.checkBoxLineStrings.TabIndex = 3;
            this.checkBoxLineStrings.Text = "Line Strings";
            // 
            // checkBoxPoints
            // 
            this.checkBoxPoints.AutoSize = true;
            this.checkBoxPoints.Location = new System.Drawing.Point(15, 114);
            this.checkBoxPoints.Name = "checkBoxPoints";
            this.checkBoxPoints.TabIndex = 4;
            this.checkBoxPoints.Text = "Points (zero-length lines)";
            // 
            // buttonDelete
            // 
            this.buttonDelete.Location = new System.Drawing.Point(54, 145);
            this.buttonDelete.Name = "buttonDelete";
            this.buttonDelete.Size = new System.Drawing.Size(75, 23);
            this.buttonDelete.TabIndex = 5;
            this.buttonDelete.Text = "Delete";
            this.buttonDelete.Click += new System.EventHandler(this.buttonDelete_Click);
            // 
            // buttonClose
            // 
            this.buttonClose.Location = new System.Drawing.Point(135, 145);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 6;
            this.buttonClose.Text = "Close";
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // MainForm
            // 
            this.ClientSize = new System.Drawing.Size(224, 181);
            this.Controls.Add(this.labelLength);
            this.Controls.Add(this.textBoxLength);
            this.Controls.Add(this.checkBoxArcs);
            this.Controls.Add(this.checkBoxLines);
            this.Controls.Add(this.checkBoxLineStrings);
            this.Controls.Add(this.checkBoxPoints);
            this.Controls.Add(this.buttonDelete);
            this.Controls.Add(this.buttonClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainForm";
            this.Text = "Delete Short Elements";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label labelLength;
        public System.Windows.Forms.TextBox textBoxLength;
        public System.Windows.Forms.CheckBox checkBoxArcs;
        public System.Windows.Forms.CheckBox checkBoxLines;
        public System.Windows.Forms.CheckBox checkBoxLineStrings;
        public System.Windows.Forms.CheckBox checkBoxPoints;
        private System.Windows.Forms.Button buttonDelete;
        private System.Windows.Forms.Button buttonClose;
    }
}
