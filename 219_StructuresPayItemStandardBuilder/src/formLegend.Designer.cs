namespace StructuresPayItemStandardBuilder
{
    partial class formLegend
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.labelBridge = new System.Windows.Forms.Label();
            this.labelPayItem = new System.Windows.Forms.Label();
            this.labelCustomPayItem = new System.Windows.Forms.Label();
            this.labelStandard = new System.Windows.Forms.Label();
            this.labelCheckStates = new System.Windows.Forms.Label();
            this.buttonClose = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labelBridge
            // 
            this.labelBridge.AutoSize = true;
            this.labelBridge.Location = new System.Drawing.Point(12, 12);
            this.labelBridge.Name = "labelBridge";
            this.labelBridge.TabIndex = 0;
            this.labelBridge.Text = "BRIDGE: bridge number";
            // 
            // labelPayItem
            // 
            this.labelPayItem.AutoSize = true;
            this.labelPayItem.Location = new System.Drawing.Point(32, 40);
            this.labelPayItem.Name = "labelPayItem";
            this.labelPayItem.TabIndex = 1;
            this.labelPayItem.Text = "Pay item: description (has standards)";
            // 
            // labelCustomPayItem
            // 
            this.labelCustomPayItem.AutoSize = true;
            this.labelCustomPayItem.Location = new System.Drawing.Point(32, 68);
            this.labelCustomPayItem.Name = "labelCustomPayItem";
            this.labelCustomPayItem.TabIndex = 2;
            this.labelCustomPayItem.Text = "User Added Standards";
            // 
            // labelStandard
            // 
            this.labelStandard.AutoSize = true;
            this.labelStandard.Location = new System.Drawing.Point(52, 96);
            this.labelStandard.Name = "labelStandard";
            this.labelStandard.TabIndex = 3;
            this.labelStandard.Text = "Standard number: description";
            // 
            // labelCheckStates
            // 
            this.labelCheckStates.AutoSize = true;
            this.labelCheckStates.Location = new System.Drawing.Point(12, 128);
            this.labelCheckStates.Name = "labelCheckStates";
            this.labelCheckStates.TabIndex = 4;
            this.labelCheckStates.Text = "Checked standards go into the bridge PDF.\r\nA checked bridge or pay item includes all of its standards;\r\na shaded box means only some of them are checked.";
            // 
            // buttonClose
            // 
            this.buttonClose.Location = new System.Drawing.Point(297, 190);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 5;
            this.buttonClose.Text = "Close";
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // formLegend
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(384, 225);
            this.Controls.Add(this.buttonClose);
            this.Controls.Add(this.labelCheckStates);
            this.Controls.Add(this.labelStandard);
            this.Controls.Add(this.labelCustomPayItem);
            this.Controls.Add(this.labelPayItem);
            this.Controls.Add(this.labelBridge);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "formLegend";
            this.Text = "Legend";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label labelBridge;
        private System.Windows.Forms.Label labelPayItem;
        private System.Windows.Forms.Label labelCustomPayItem;
        private System.Windows.Forms.Label labelStandard;
        private System.Windows.Forms.Label labelCheckStates;
        private System.Windows.Forms.Button buttonClose;
    }
}
