/*
 * Builds the RefTools dialog in code. It has a Files tab, plus one tab per added Modify Reference
 * operation, and buttons that pass each job to App.Process. Every close request is routed to
 * App.ExitInstance unless AllowToClose is already set.
 */
using System;
using System.Windows.Forms;

namespace APP.Dialogs.RefTools
{
	/// <summary>
	/// The RefTools main dialog: the folder, patterns and subfolder choice of the files to process (first tab), one tab a
	/// Modify Reference operation after it, and the jobs: design file reports and reference changes for the active
	/// design file or for the files of the folder. Closing it ends the application (ExitInstance sets AllowToClose).
	/// </summary>
	internal class RefTools : Form
	{
		private readonly APP.Application App;
		/// <summary>
		/// Stays false until the application sets it. While it is false, every close request is
		/// cancelled in RefTools_FormClosing.
		/// </summary>
		internal bool AllowToClose = false;

		internal TabControl tabControl1;
		internal TextBox txtSelectedFolder;
		internal CheckBox chkProcessSubfolders;
		internal TextBox txtIncludePattern;
		internal TextBox txtIgnorePattern;
		internal Button btnReportCurrent;
		internal Button btnReportMultiple;
		internal Button btnAddModifyReference;
		internal Button btnModifyCurrent;
		internal Button btnModifyMultiple;
		internal Button btnClose;

		internal RefTools(APP.Application app)
		{
			this.App = app;
			InitializeComponent();
			this.Text = "RefTools " + app.VersionString;
		}

		private void InitializeComponent()
		{
			this.tabControl1 = new TabControl { Left = 8, Top = 8, Width = 464, Height = 300 };
			TabPage files = new TabPage("Files");
			files.Controls.Add(new Label { Text = "Folder", Left = 8, Top = 12, Width = 90 });
			this.txtSelectedFolder = new TextBox { Name = "txtSelectedFolder", Left = 100, Top = 10, Width = 340 };
			this.chkProcessSubfolders = new CheckBox { Name = "chkProcessSubfolders", Text = "Process subfolders", Left = 100, Top = 38, Width = 200 };
			files.Controls.Add(new Label { Text = "Include", Left = 8, Top = 70, Width = 90 });
			this.txtIncludePattern = new TextBox { Name = "txtIncludePattern", Text = "*.dgn", Left = 100, Top = 68, Width = 340 };
			files.Controls.Add(new Label { Text = "Ignore", Left = 8, Top = 98, Width = 90 });
			this.txtIgnorePattern = new TextBox { Name = "txtIgnorePattern", Left = 100, Top = 96, Width = 340 };
			files.Controls.Add(this.txtSelectedFolder);
			files.Controls.Add(this.chkProcessSubfolders);
			files.Controls.Add(this.txtIncludePattern);
			files.Controls.Add(this.txtIgnorePattern);
			this.tabControl1.TabPages.Add(files);

			this.btnReportCurrent = new Button { Text = "Report Active File", Left = 8, Top = 316, Width = 150 };
			this.btnReportMultiple = new Button { Text = "Report Files", Left = 164, Top = 316, Width = 150 };
			this.btnAddModifyReference = new Button { Text = "Add Modify Reference", Left = 320, Top = 316, Width = 150 };
			this.btnModifyCurrent = new Button { Text = "Modify Active File", Left = 8, Top = 346, Width = 150 };
			this.btnModifyMultiple = new Button { Text = "Modify Files", Left = 164, Top = 346, Width = 150 };
			this.btnClose = new Button { Text = "Close", Left = 320, Top = 346, Width = 150 };
			this.btnReportCurrent.Click += new EventHandler(this.btnReportCurrent_Click);
			this.btnReportMultiple.Click += new EventHandler(this.btnReportMultiple_Click);
			this.btnAddModifyReference.Click += new EventHandler(this.btnAddModifyReference_Click);
			this.btnModifyCurrent.Click += new EventHandler(this.btnModifyCurrent_Click);
			this.btnModifyMultiple.Click += new EventHandler(this.btnModifyMultiple_Click);
			this.btnClose.Click += new EventHandler(this.btnClose_Click);

			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.btnReportCurrent);
			this.Controls.Add(this.btnReportMultiple);
			this.Controls.Add(this.btnAddModifyReference);
			this.Controls.Add(this.btnModifyCurrent);
			this.Controls.Add(this.btnModifyMultiple);
			this.Controls.Add(this.btnClose);
			this.ClientSize = new System.Drawing.Size(480, 380);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.FormClosing += new FormClosingEventHandler(this.RefTools_FormClosing);
		}

		private void btnReportCurrent_Click(object sender, EventArgs e)
		{
			App.Process.GenerateReportsCurrentDesignFile();
		}

		private void btnReportMultiple_Click(object sender, EventArgs e)
		{
			App.Process.GenerateReportsMultipleDesignFiles();
		}

		/// <summary>A new tab holding one Modify Reference operation.</summary>
		private void btnAddModifyReference_Click(object sender, EventArgs e)
		{
			// TabPages.Count includes the Files tab, so the first added tab is named "Modify
			// Reference 1", the next "Modify Reference 2", and so on.
			TabPage page = new TabPage("Modify Reference " + this.tabControl1.TabPages.Count.ToString());
			page.Controls.Add(new APP.Dialogs.RefTools.FileOperations.ModifyReference { Dock = DockStyle.Fill });
			this.tabControl1.TabPages.Add(page);
			// The new tab is selected so its operation is shown at once.
			this.tabControl1.SelectedTab = page;
		}

		private void btnModifyCurrent_Click(object sender, EventArgs e)
		{
			App.Process.ModifyCurrentDesignFile();
		}

		private void btnModifyMultiple_Click(object sender, EventArgs e)
		{
			App.Process.ModifyMultipleDesignFiles();
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			this.Close();
		}

		/// <summary>Closing the dialog ends the application; the application's own close (AllowToClose) goes through.</summary>
		private void RefTools_FormClosing(object sender, FormClosingEventArgs e)
		{
			if (this.AllowToClose)
				return;
			// This covers both the Close button and the title-bar close. The window stays open,
			// and the application's exit path takes over.
			e.Cancel = true;
			App.ExitInstance();
		}
	}
}
