namespace BRIVABEX.Dialogs.ProcessingDialog
{
	partial class ProcessingDialog
	{
		private System.Windows.Forms.TextBox textBox1;
		private System.Windows.Forms.Button btnFinished;
		private System.Windows.Forms.Button btnCancel;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#region Windows Form Designer Code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ProcessingDialog));
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.btnFinished = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // textBox1
            // 
            this.textBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textBox1.Location = new System.Drawing.Point(0, 0);
            this.textBox1.Multiline = true;
            this.textBox1.Name = "textBox1";
            this.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBox1.Size = new System.Drawing.Size(544, 192);
            this.textBox1.TabIndex = 1;
            this.textBox1.Text = "";
            // 
            // btnFinished
            // 
            this.btnFinished.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnFinished.Enabled = false;
            this.btnFinished.Location = new System.Drawing.Point(288, 204);
            this.btnFinished.Name = "btnFinished";
            this.btnFinished.Size = new System.Drawing.Size(104, 24);
            this.btnFinished.TabIndex = 2;
            this.btnFinished.Text = "Finished";
            this.btnFinished.Click += new System.EventHandler(this.btnFinished_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(160, 204);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(104, 24);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // ProcessingDialog
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(544, 234);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                      this.btnCancel,
                                      this.btnFinished,
                                      this.textBox1});
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = new System.Drawing.Point(220, 180);
            this.Name = "ProcessingDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "SheetInfo Processing Dialog";
            this.TopMost = true;
            this.Closing += new System.ComponentModel.CancelEventHandler(this.ProcessingDialog_Closing);
            this.Closed += new System.EventHandler(this.ProcessingDialog_Closed);
            this.ResumeLayout(false);

		}
		#endregion
    }
}
