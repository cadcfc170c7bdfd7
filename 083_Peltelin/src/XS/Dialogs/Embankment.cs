using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Peltelin.XS.Methods;
using Peltelin.XS.Methods.Embankment;

namespace Peltelin.XS.Dialogs
{
	/// <summary>
	/// The Earthwork Record System embankment report (declared nowhere; written from its callers, beside Drainage): the
	/// typical-section records of the cross-section data (EmbankmentTypicalSectionData) in a grid, and Generate Plot File,
	/// which writes them through EmbankmentOperations.GenerateEarthworkRecordSystemPlotFile. The cells and density log runs are filled by the cross-section tools. The host's EmbankmentCMD
	/// and new-design-file messages arrive in Messenger_MessageReceivedEvent.
	/// </summary>
	internal class Embankment : Form
	{
		internal Application App;
		internal bool AllowClose = false;
		internal DataGridView gridTypicalSections;
		internal Button btnGeneratePlotFile;
		internal Button btnClose;
		internal string PlotFilename = "";

		internal Embankment(Application app)
		{
			App = app;
			gridTypicalSections = new DataGridView();
			btnGeneratePlotFile = new Button();
			btnClose = new Button();
			SuspendLayout();
			gridTypicalSections.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			gridTypicalSections.Location = new Point(8, 8);
			gridTypicalSections.Size = new Size(560, 260);
			gridTypicalSections.Name = "gridTypicalSections";
			btnGeneratePlotFile.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			btnGeneratePlotFile.Location = new Point(8, 276);
			btnGeneratePlotFile.Size = new Size(140, 26);
			btnGeneratePlotFile.Name = "btnGeneratePlotFile";
			btnGeneratePlotFile.Text = "&Generate Plot File";
			btnGeneratePlotFile.Click += new EventHandler(btnGeneratePlotFile_Click);
			btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			btnClose.Location = new Point(493, 276);
			btnClose.Size = new Size(75, 26);
			btnClose.Name = "btnClose";
			btnClose.Text = "&Close";
			btnClose.Click += new EventHandler(btnClose_Click);
			ClientSize = new Size(576, 310);
			Controls.Add(gridTypicalSections);
			Controls.Add(btnGeneratePlotFile);
			Controls.Add(btnClose);
			Name = "Embankment";
			Text = "ERS - Embankment Report";
			StartPosition = FormStartPosition.Manual;
			Load += new EventHandler(Embankment_Load);
			Closing += new System.ComponentModel.CancelEventHandler(Embankment_Closing);
			ResumeLayout(false);
		}

		private void Embankment_Load(object sender, EventArgs e)
		{
			App.SendMessage("SetAppWindowOwned:" + Handle.ToString());
			App.DialogTitleRoot = "ERS - Embankment Report";
			// The cross-section data the plot file is written from: the cells, the typical sections and the density log
			// runs of each section at each cell.
			if (App.XsDataSet == null) App.XsDataSet = new DataSet("XSData");
			XsDataSetMethods methods = new XsDataSetMethods(App);
			if (App.XsDataSet.Tables["XSCells"] == null) methods.BuildXSCellsTable();
			if (App.XsDataSet.Tables["EmbankmentTypicalSectionData"] == null) methods.BuildEmbankmentTypicalSectionDataTable();
			if (App.XsDataSet.Tables["EmbankmentDensityLogRuns"] == null)
			{
				methods.BuildEmbankmentDensityLogRunsTable();
				methods.DefineEmbankmentDensityLogRunsRelation();
				methods.DefineEmbankmentTypicalSectionDataRelation();
			}
			gridTypicalSections.DataSource = App.XsDataSet.Tables["EmbankmentTypicalSectionData"];
		}

		private void Embankment_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Closed from the host (CloseApplication) or by Close; the main form is shown again, as after Drainage.
			if (App.MainForm != null && !App.MainForm.IsDisposed)
			{
				App.SetPrimaryForm(App.MainForm);
				App.MainForm.Show();
			}
			App.Embankment = null;
		}

		/// <summary>Asks for the plot file and writes the typical sections into it (a new file).</summary>
		private void btnGeneratePlotFile_Click(object sender, EventArgs e)
		{
			using (SaveFileDialog dialog = new SaveFileDialog())
			{
				dialog.Filter = "ERS Embankment plot file (*.txt)|*.txt|All files (*.*)|*.*";
				if (dialog.ShowDialog(this) != DialogResult.OK) return;
				PlotFilename = dialog.FileName;
			}
			GeneratePlotFile(false);
		}

		internal void GeneratePlotFile(bool append_data)
		{
			gridTypicalSections.EndEdit();
			new EmbankmentOperations(App).GenerateEarthworkRecordSystemPlotFile(append_data, PlotFilename);
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			AllowClose = true;
			Close();
		}

		/// <summary>
		/// The host's messages for this dialog ("command:arguments"): CloseApplication closes it; a new design file
		/// leaves the report's records as they are. The reply is empty.
		/// </summary>
		internal string Messenger_MessageReceivedEvent(string message_data)
		{
			string command = message_data;
			int index = message_data.IndexOf(":");
			if (index >= 0) command = message_data.Substring(0, index);
			if (command == "CloseApplication")
			{
				AllowClose = true;
				Close();
			}
			return "";
		}
	}
}
