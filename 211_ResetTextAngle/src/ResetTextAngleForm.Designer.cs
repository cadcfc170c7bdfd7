namespace ResetTextAngle
{
    partial class ResetTextAngleForm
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
            this.labelDegrees = new System.Windows.Forms.Label();
            this.textBoxDegrees = new System.Windows.Forms.TextBox();
            this.checkBoxViewAngle = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // labelDegrees
            // 
            this.labelDegrees.AutoSize = true;
            this.labelDegrees.Location = new System.Drawing.Point(12, 15);
            this.labelDegrees.Name = "labelDegrees";
            this.labelDegrees.Size = new System.Drawing.Size(100, 13);
            this.labelDegrees.Text = "Degrees to rotate:";
            // 
            // textBoxDegrees
            // 
            this.textBoxDegrees.Location = new System.Drawing.Point(118, 12);
            this.textBoxDegrees.Name = "textBoxDegrees";
            this.textBoxDegrees.Size = new System.Drawing.Size(80, 20);
            this.textBoxDegrees.TabIndex = 0;
            this.textBoxDegrees.TextChanged += new System.EventHandler(this.textBoxDegrees_TextChanged);
            // 
            // checkBoxViewAngle
            // 
            this.checkBoxViewAngle.AutoSize = true;
            this.checkBoxViewAngle.Location = new System.Drawing.Point(15, 42);
            this.checkBoxViewAngle.Name = "checkBoxViewAngle";
            this.checkBoxViewAngle.TabIndex = 1;
            this.checkBoxViewAngle.Text = "View angle";
            this.checkBoxViewAngle.CheckedChanged += new System.EventHandler(this.checkBoxViewAngle_CheckedChanged);
            // 
            // Form1
            // 
            this.ClientSize = new System.Drawing.Size(214, 75);
            this.Controls.Add(this.labelDegrees);
            this.Controls.Add(this.textBoxDegrees);
            this.Controls.Add(this.checkBoxViewAngle);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "Form1";
            this.Text = "Reset Text Angle";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label labelDegrees;
        private System.Windows.Forms.TextBox textBoxDegrees;
        private System.Windows.Forms.CheckBox checkBoxViewAngle;
    }
}
