/*
 * Shows a list of engineering records and applies the chosen one to the sheet that is currently
 * open. Load fills the list from App.Settings, and the first Activated event focuses the list and
 * selects its first entry. OK marks only the current sheet node, stores the record and the
 * component folder on it, sends the metadata XML to the host and refreshes the sheet. Activation
 * and closing are reported to App.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
	internal class AddEngineeringRecord : System.Windows.Forms.Form
	{
		private Application App;
		/// <summary>
		/// Makes InitializeForm run on the first activation only, not each time the dialog gets
		/// focus back.
		/// </summary>
		private bool FormInitialized;

		private System.Windows.Forms.ListBox listBox1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.ComponentModel.Container components = null;

		internal AddEngineeringRecord(Application app)
		{
			this.App = app;
			InitializeComponent();
		}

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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AddEngineeringRecord));
			this.listBox1 = new System.Windows.Forms.ListBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// listBox1
			// 
			this.listBox1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.listBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listBox1.Location = new System.Drawing.Point(0, 0);
			this.listBox1.Name = "listBox1";
			this.listBox1.ScrollAlwaysVisible = true;
			this.listBox1.Size = new System.Drawing.Size(200, 117);
			this.listBox1.TabIndex = 0;
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnOK.Location = new System.Drawing.Point(24, 136);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "&OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(108, 136);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// panel1
			// 
			this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel1.Controls.Add(this.listBox1);
			this.panel1.Location = new System.Drawing.Point(4, 4);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(204, 124);
			this.panel1.TabIndex = 3;
			// 
			// AddEngineeringRecord
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(212, 166);
			this.ControlBox = false;
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Location = new System.Drawing.Point(-1000, -1000);
			this.Name = "AddEngineeringRecord";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "AddEngineeringRecord";
			this.Load += new System.EventHandler(this.AddEngineeringRecord_Load);
			this.Closed += new System.EventHandler(this.AddEngineeringRecord_Closed);
			this.Activated += new System.EventHandler(this.AddEngineeringRecord_Activated);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		#region Private functions		
		private void LoadForm()
		{
			this.App.Settings.CreateEngineeringRecordList(this.listBox1.Items);
		}

		private void InitializeForm()
		{
			this.listBox1.Focus();
			// With an empty list nothing is selected, so a later OK changes nothing.
			if (this.listBox1.Items.Count > 0)
			{
				this.listBox1.SelectedIndex = 0;
			}
		}

		private void AddEngineeringRecordCell()
		{
			string erecord = "";
			try
			{
				// With no selection, SelectedItem is null and ToString throws; the catch returns
				// with no changes made. An empty record text also returns.
				erecord = this.listBox1.SelectedItem.ToString();
			}
			catch
			{
				return;
			}
			if (erecord.Length <= 0)
			{
				return;
			}

			BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper wrapper;
			wrapper = this.App.MainForm.SingleView.GetSheetNodeWrapper();
			if (wrapper == null)
			{
				return;
			}
			// Every sheet is unmarked before the current one is marked, so only this sheet is
			// marked when the metadata is sent.
			wrapper.SetAllSheetsMarked(false);

			wrapper.SetMarked(true);
			wrapper.SetEngineeringRecord(erecord);

			string path = this.App.SendMessage("GetCurrentDesignFilePath");
			string foldername = this.App.SheetInfo.GetComponentFolderName(path);
			// The folder is normalized before it is stored, e.g. " abc " becomes "ABC".
			foldername = foldername.Trim().ToUpper();
			wrapper.SetComponentFolder(foldername);

			// The whole metadata document's OuterXml follows the command prefix in a single
			// message.
			this.App.SendMessage("AddEngineeringRecords:" + this.App.MainForm.SingleView.DgnMetaData.OuterXml);
			this.App.MainForm.SingleView.RefreshCurrentSheet();
		}
		#endregion

		#region EventHandlers
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			AddEngineeringRecordCell();
			// The form closes even when nothing was applied.
			this.Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void AddEngineeringRecord_Load(object sender, System.EventArgs e)
		{
			LoadForm();
		}

		private void AddEngineeringRecord_Activated(object sender, System.EventArgs e)
		{
			if (!this.FormInitialized)
			{
				this.FormInitialized = true;
				InitializeForm();
			}
			// Reported on every activation, not only the first.
			this.App.ChildFormActivated();
		}

		private void AddEngineeringRecord_Closed(object sender, System.EventArgs e)
		{
			this.App.ChildFormClosed();
		}
		#endregion

	}
}
