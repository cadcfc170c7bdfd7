namespace BoxCulvertBuilder
{
    partial class formDataValidation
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
            this.labelMessage = new System.Windows.Forms.Label();
            this.checkBoxBarrel = new System.Windows.Forms.CheckBox();
            this.checkBoxLeftHeadCutoffWall = new System.Windows.Forms.CheckBox();
            this.checkBoxRightHeadCutoffWall = new System.Windows.Forms.CheckBox();
            this.checkBoxLeftBeginWingWall = new System.Windows.Forms.CheckBox();
            this.checkBoxLeftEndWingWall = new System.Windows.Forms.CheckBox();
            this.checkBoxRightBeginWingWall = new System.Windows.Forms.CheckBox();
            this.checkBoxRightEndWingWall = new System.Windows.Forms.CheckBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // labelMessage
            this.labelMessage.AutoSize = true;
            this.labelMessage.Location = new System.Drawing.Point(12, 10);
            this.labelMessage.Name = "labelMessage";
            this.labelMessage.Text = "Parts read from the workbook (checked: valid). Draw the box anyway?";
            this.Controls.Add(this.labelMessage);
            // checkBoxBarrel
            this.checkBoxBarrel.AutoCheck = false;
            this.checkBoxBarrel.AutoSize = true;
            this.checkBoxBarrel.Location = new System.Drawing.Point(15, 35);
            this.checkBoxBarrel.Name = "checkBoxBarrel";
            this.checkBoxBarrel.Text = "Barrel (BoxData)";
            this.Controls.Add(this.checkBoxBarrel);
            // checkBoxLeftHeadCutoffWall
            this.checkBoxLeftHeadCutoffWall.AutoCheck = false;
            this.checkBoxLeftHeadCutoffWall.AutoSize = true;
            this.checkBoxLeftHeadCutoffWall.Location = new System.Drawing.Point(15, 58);
            this.checkBoxLeftHeadCutoffWall.Name = "checkBoxLeftHeadCutoffWall";
            this.checkBoxLeftHeadCutoffWall.Text = "Left head / cutoff wall (LHCData)";
            this.Controls.Add(this.checkBoxLeftHeadCutoffWall);
            // checkBoxRightHeadCutoffWall
            this.checkBoxRightHeadCutoffWall.AutoCheck = false;
            this.checkBoxRightHeadCutoffWall.AutoSize = true;
            this.checkBoxRightHeadCutoffWall.Location = new System.Drawing.Point(15, 81);
            this.checkBoxRightHeadCutoffWall.Name = "checkBoxRightHeadCutoffWall";
            this.checkBoxRightHeadCutoffWall.Text = "Right head / cutoff wall (RHCData)";
            this.Controls.Add(this.checkBoxRightHeadCutoffWall);
            // checkBoxLeftBeginWingWall
            this.checkBoxLeftBeginWingWall.AutoCheck = false;
            this.checkBoxLeftBeginWingWall.AutoSize = true;
            this.checkBoxLeftBeginWingWall.Location = new System.Drawing.Point(15, 104);
            this.checkBoxLeftBeginWingWall.Name = "checkBoxLeftBeginWingWall";
            this.checkBoxLeftBeginWingWall.Text = "Left begin wing wall (LBWData)";
            this.Controls.Add(this.checkBoxLeftBeginWingWall);
            // checkBoxLeftEndWingWall
            this.checkBoxLeftEndWingWall.AutoCheck = false;
            this.checkBoxLeftEndWingWall.AutoSize = true;
            this.checkBoxLeftEndWingWall.Location = new System.Drawing.Point(15, 127);
            this.checkBoxLeftEndWingWall.Name = "checkBoxLeftEndWingWall";
            this.checkBoxLeftEndWingWall.Text = "Left end wing wall (LEWData)";
            this.Controls.Add(this.checkBoxLeftEndWingWall);
            // checkBoxRightBeginWingWall
            this.checkBoxRightBeginWingWall.AutoCheck = false;
            this.checkBoxRightBeginWingWall.AutoSize = true;
            this.checkBoxRightBeginWingWall.Location = new System.Drawing.Point(15, 150);
            this.checkBoxRightBeginWingWall.Name = "checkBoxRightBeginWingWall";
            this.checkBoxRightBeginWingWall.Text = "Right begin wing wall (RBWData)";
            this.Controls.Add(this.checkBoxRightBeginWingWall);
            // checkBoxRightEndWingWall
            this.checkBoxRightEndWingWall.AutoCheck = false;
            this.checkBoxRightEndWingWall.AutoSize = true;
            this.checkBoxRightEndWingWall.Location = new System.Drawing.Point(15, 173);
            this.checkBoxRightEndWingWall.Name = "checkBoxRightEndWingWall";
            this.checkBoxRightEndWingWall.Text = "Right end wing wall (REWData)";
            this.Controls.Add(this.checkBoxRightEndWingWall);
            // buttonOK
            this.buttonOK.Location = new System.Drawing.Point(200, 206);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.Text = "OK";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // buttonCancel
            this.buttonCancel.Location = new System.Drawing.Point(281, 206);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // formDataValidation
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(370, 241);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "formDataValidation";
            this.Text = "Box Culvert Data";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label labelMessage;
        internal System.Windows.Forms.CheckBox checkBoxBarrel;
        internal System.Windows.Forms.CheckBox checkBoxLeftHeadCutoffWall;
        internal System.Windows.Forms.CheckBox checkBoxRightHeadCutoffWall;
        internal System.Windows.Forms.CheckBox checkBoxLeftBeginWingWall;
        internal System.Windows.Forms.CheckBox checkBoxLeftEndWingWall;
        internal System.Windows.Forms.CheckBox checkBoxRightBeginWingWall;
        internal System.Windows.Forms.CheckBox checkBoxRightEndWingWall;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
    }
}
