using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace APP.Landscape.Forms.ToolbarChildForms
{
	/// <summary>
	/// The Generate Reports panel of the toolbar: its buttons start the quantity tabulation over the project's sheets
	/// (QuantityTabulationMethods.RunBatch, which nothing else starts), on the Excel template or on the newer one.
	/// </summary>
	internal class GenerateReportsForm : Form
	{
		private System.Windows.Forms.Button btnQuantityTabulation;
		private System.Windows.Forms.Button btnQuantityTabulationNew;
		private System.ComponentModel.Container components = null;

		internal Application App;

		internal GenerateReportsForm(Application app)
		{
			App = app;
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.btnQuantityTabulation = new System.Windows.Forms.Button();
			this.btnQuantityTabulationNew = new System.Windows.Forms.Button();
			this.SuspendLayout();

			this.btnQuantityTabulation.Location = new System.Drawing.Point(8, 8);
			this.btnQuantityTabulation.Name = "btnQuantityTabulation";
			this.btnQuantityTabulation.Size = new System.Drawing.Size(220, 28);
			this.btnQuantityTabulation.TabIndex = 0;
			this.btnQuantityTabulation.Text = "&Quantity Tabulation";
			this.btnQuantityTabulation.Click += new System.EventHandler(this.btnQuantityTabulation_Click);

			this.btnQuantityTabulationNew.Location = new System.Drawing.Point(8, 42);
			this.btnQuantityTabulationNew.Name = "btnQuantityTabulationNew";
			this.btnQuantityTabulationNew.Size = new System.Drawing.Size(220, 28);
			this.btnQuantityTabulationNew.TabIndex = 1;
			this.btnQuantityTabulationNew.Text = "Quantity Tabulation (&New Template)";
			this.btnQuantityTabulationNew.Click += new System.EventHandler(this.btnQuantityTabulationNew_Click);

			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(236, 78);
			this.Controls.Add(this.btnQuantityTabulation);
			this.Controls.Add(this.btnQuantityTabulationNew);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "GenerateReportsForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Generate Reports";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.GenerateReportsForm_Closing);
			this.Load += new System.EventHandler(this.GenerateReportsForm_Load);
			this.ResumeLayout(false);
		}
		#endregion

		private void GenerateReportsForm_Load(object sender, System.EventArgs e)
		{
			// SET THIS AS A CHILD FORM OF MICROSTATION
			App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
		}

		private void GenerateReportsForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			App.MainForm.HideGenerateReports();
			e.Cancel = true;
		}

		private void btnQuantityTabulation_Click(object sender, System.EventArgs e)
		{
			App.MainForm.HideGenerateReports();
			App.QuantityTabulationMethods.RunBatch(false);
		}

		private void btnQuantityTabulationNew_Click(object sender, System.EventArgs e)
		{
			App.MainForm.HideGenerateReports();
			App.QuantityTabulationMethods.RunBatch(true);
		}
	}
}
