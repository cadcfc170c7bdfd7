/*
 * A Windows Forms user control that lists sheet metadata rows from App.NavigatorDataSet in a
 * DataGrid, filters them by component and passes button clicks to App.Renumbering or to child
 * dialogs shown through App.ShowChildForm. DoLayout builds a sorted DataView over the
 * SheetMetadata table, applies column styles that depend on revision mode, renumbering mode and
 * the auto-number checkbox, then refills the component combo. Changing the combo's selection
 * filters that same view and updates the count box. The selection helpers and event handlers all
 * cast the grid's DataSource to that DataView, so DoLayout has to run before they can do anything.
 * Double-clicking a row sends an open-file message through App.SendMessage, then polls on a timer
 * until the reply says the open has finished, and then posts a message to open the row's model.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.IO;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using BRIVABEX.Controls;

namespace BRIVABEX.SheetInfo.Views
{
	/// <summary>
	/// Summary description for NavigatorView.
	/// </summary>
	internal class NavigatorView : System.Windows.Forms.UserControl
	{
		internal BRIVABEX.Application App;
		/// <summary>
		/// Set together with CurrentDataView by dataGrid1_MouseUp just before the revision
		/// description dialog is shown; -1 means no revise cell has been clicked yet.
		/// </summary>
		internal int CurrentRow = -1;
		internal string LastRevisionDate = "";
		internal string LastRevisionBy = "";
		internal string LastRevisionDescription = "";
		internal DataView CurrentDataView;

		/// <summary>
		/// Full path built by dataGrid1_DoubleClick; the timer handler does not read it again once
		/// the open request is sent.
		/// </summary>
		internal string OpenDgnFile = "";
		/// <summary>
		/// Stays empty if the row's ModelName cannot be read, and the empty name is still posted
		/// once the file is open.
		/// </summary>
		internal string OpenDgnModel = "";
		internal System.Windows.Forms.Timer OpenDgnTimer;
		/// <summary>
		/// Counts consecutive empty replies while polling; reset to 0 for each new open request.
		/// </summary>
		internal int FailCount = 0;

		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Panel panel2;
		internal System.Windows.Forms.DataGrid dataGrid1;
		internal System.Windows.Forms.ComboBox cboComponents;
		private System.Windows.Forms.TextBox txtSheetCount;
		private System.Windows.Forms.Label label1;
		internal System.Windows.Forms.Panel panRenumButtons;
		private System.Windows.Forms.Button btnSubtractOne;
		private System.Windows.Forms.Button btnAddOne;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Panel panel4;
		private System.Windows.Forms.Button btnRemoveGaps;
		private System.Windows.Forms.Button btnInsertGaps;
		private System.Windows.Forms.Button btnEditSheet;
		private System.Windows.Forms.Panel panel5;
		private System.Windows.Forms.Button btnSequence;
		private System.Windows.Forms.Button btnAutoNumber;
		public System.Windows.Forms.CheckBox chkAutoNumber;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.Button btnSheetOrder;
		private System.Windows.Forms.Button btnEditSheetPrefix;
		private System.ComponentModel.IContainer components;

		public NavigatorView(BRIVABEX.Application app)
		{
			// Handlers wired by InitializeComponent dereference App, so it is assigned before that
			// call.
			this.App = app;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the .code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NavigatorView));
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.panel2 = new System.Windows.Forms.Panel();
			this.panRenumButtons = new System.Windows.Forms.Panel();
			this.panel4 = new System.Windows.Forms.Panel();
			this.btnRemoveGaps = new System.Windows.Forms.Button();
			this.btnInsertGaps = new System.Windows.Forms.Button();
			this.btnSequence = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnEditSheet = new System.Windows.Forms.Button();
			this.btnEditSheetPrefix = new System.Windows.Forms.Button();
			this.panel3 = new System.Windows.Forms.Panel();
			this.btnAddOne = new System.Windows.Forms.Button();
			this.btnSubtractOne = new System.Windows.Forms.Button();
			this.panel5 = new System.Windows.Forms.Panel();
			this.btnSheetOrder = new System.Windows.Forms.Button();
			this.chkAutoNumber = new System.Windows.Forms.CheckBox();
			this.btnAutoNumber = new System.Windows.Forms.Button();
			this.txtSheetCount = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.cboComponents = new System.Windows.Forms.ComboBox();
			this.dataGrid1 = new System.Windows.Forms.DataGrid();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.panel2.SuspendLayout();
			this.panRenumButtons.SuspendLayout();
			this.panel4.SuspendLayout();
			this.panel1.SuspendLayout();
			this.panel3.SuspendLayout();
			this.panel5.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dataGrid1)).BeginInit();
			this.SuspendLayout();
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(0, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(5, 432);
			this.splitter1.TabIndex = 1;
			this.splitter1.TabStop = false;
			// 
			// panel2
			// 
			this.panel2.BackColor = System.Drawing.SystemColors.Control;
			this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.panRenumButtons,
																				 this.txtSheetCount,
																				 this.label1,
																				 this.cboComponents,
																				 this.dataGrid1});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel2.Location = new System.Drawing.Point(5, 0);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(695, 432);
			this.panel2.TabIndex = 2;
			// 
			// panRenumButtons
			// 
			this.panRenumButtons.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.panRenumButtons.BackColor = System.Drawing.Color.LightSteelBlue;
			this.panRenumButtons.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panRenumButtons.Controls.AddRange(new System.Windows.Forms.Control[] {
																						  this.panel4,
																						  this.panel1,
																						  this.panel3,
																						  this.panel5});
			this.panRenumButtons.Location = new System.Drawing.Point(8, 393);
			this.panRenumButtons.Name = "panRenumButtons";
			this.panRenumButtons.Size = new System.Drawing.Size(677, 35);
			this.panRenumButtons.TabIndex = 8;
			// 
			// panel4
			// 
			this.panel4.BackColor = System.Drawing.Color.LightSteelBlue;
			this.panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel4.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnRemoveGaps,
																				 this.btnInsertGaps,
																				 this.btnSequence});
			this.panel4.Location = new System.Drawing.Point(158, -2);
			this.panel4.Name = "panel4";
			this.panel4.Size = new System.Drawing.Size(112, 38);
			this.panel4.TabIndex = 15;
			// 
			// btnRemoveGaps
			// 
			this.btnRemoveGaps.BackColor = System.Drawing.SystemColors.Control;
			this.btnRemoveGaps.Image = ((System.Drawing.Image)(resources.GetObject("btnRemoveGaps.Image")));
			this.btnRemoveGaps.Location = new System.Drawing.Point(40, 3);
			this.btnRemoveGaps.Name = "btnRemoveGaps";
			this.btnRemoveGaps.Size = new System.Drawing.Size(28, 26);
			this.btnRemoveGaps.TabIndex = 10;
			this.toolTip1.SetToolTip(this.btnRemoveGaps, "Remove all sheet placeholders");
			this.btnRemoveGaps.UseVisualStyleBackColor = false;
			this.btnRemoveGaps.Click += new System.EventHandler(this.btnRemoveGaps_Click);
			// 
			// btnInsertGaps
			// 
			this.btnInsertGaps.BackColor = System.Drawing.SystemColors.Control;
			this.btnInsertGaps.Image = ((System.Drawing.Image)(resources.GetObject("btnInsertGaps.Image")));
			this.btnInsertGaps.Location = new System.Drawing.Point(8, 3);
			this.btnInsertGaps.Name = "btnInsertGaps";
			this.btnInsertGaps.Size = new System.Drawing.Size(28, 26);
			this.btnInsertGaps.TabIndex = 9;
			this.toolTip1.SetToolTip(this.btnInsertGaps, "Insert sheet placeholders");
			this.btnInsertGaps.UseVisualStyleBackColor = false;
			this.btnInsertGaps.Click += new System.EventHandler(this.btnInsertGaps_Click);
			// 
			// btnSequence
			// 
			this.btnSequence.BackColor = System.Drawing.SystemColors.Control;
			this.btnSequence.Image = ((System.Drawing.Image)(resources.GetObject("btnSequence.Image")));
			this.btnSequence.Location = new System.Drawing.Point(72, 3);
			this.btnSequence.Name = "btnSequence";
			this.btnSequence.Size = new System.Drawing.Size(28, 26);
			this.btnSequence.TabIndex = 11;
			this.toolTip1.SetToolTip(this.btnSequence, "Sequence the sheet numbers of the selected sheets");
			this.btnSequence.UseVisualStyleBackColor = false;
			this.btnSequence.Click += new System.EventHandler(this.btnSequence_Click);
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.Color.LightSteelBlue;
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnEditSheet,
																				 this.btnEditSheetPrefix});
			this.panel1.Location = new System.Drawing.Point(-2, -2);
			this.panel1.Margin = new System.Windows.Forms.Padding(0, 0, 0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(80, 38);
			this.panel1.TabIndex = 13;
			// 
			// btnEditSheet
			// 
			this.btnEditSheet.BackColor = System.Drawing.SystemColors.Control;
			this.btnEditSheet.Image = ((System.Drawing.Image)(resources.GetObject("btnEditSheet.Image")));
			this.btnEditSheet.Location = new System.Drawing.Point(8, 3);
			this.btnEditSheet.Name = "btnEditSheet";
			this.btnEditSheet.Size = new System.Drawing.Size(28, 26);
			this.btnEditSheet.TabIndex = 5;
			this.toolTip1.SetToolTip(this.btnEditSheet, "Edit the selected sheets");
			this.btnEditSheet.UseVisualStyleBackColor = false;
			this.btnEditSheet.Click += new System.EventHandler(this.btnEditSheet_Click);
			// 
			// btnEditSheetPrefix
			// 
			this.btnEditSheetPrefix.BackColor = System.Drawing.SystemColors.Control;
			this.btnEditSheetPrefix.Image = ((System.Drawing.Image)(resources.GetObject("btnEditSheetPrefix.Image")));
			this.btnEditSheetPrefix.Location = new System.Drawing.Point(40, 3);
			this.btnEditSheetPrefix.Name = "btnEditSheetPrefix";
			this.btnEditSheetPrefix.Size = new System.Drawing.Size(28, 26);
			this.btnEditSheetPrefix.TabIndex = 6;
			this.toolTip1.SetToolTip(this.btnEditSheetPrefix, "Modify the sheet number prefix for the selected sheets");
			this.btnEditSheetPrefix.UseVisualStyleBackColor = false;
			this.btnEditSheetPrefix.Click += new System.EventHandler(this.btnEditSheetPrefix_Click);
			// 
			// panel3
			// 
			this.panel3.BackColor = System.Drawing.Color.LightSteelBlue;
			this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel3.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnAddOne,
																				 this.btnSubtractOne});
			this.panel3.Location = new System.Drawing.Point(78, -2);
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(80, 38);
			this.panel3.TabIndex = 14;
			// 
			// btnAddOne
			// 
			this.btnAddOne.BackColor = System.Drawing.SystemColors.Control;
			this.btnAddOne.Image = ((System.Drawing.Image)(resources.GetObject("btnAddOne.Image")));
			this.btnAddOne.Location = new System.Drawing.Point(8, 3);
			this.btnAddOne.Name = "btnAddOne";
			this.btnAddOne.Size = new System.Drawing.Size(28, 26);
			this.btnAddOne.TabIndex = 7;
			this.toolTip1.SetToolTip(this.btnAddOne, "Increment the sheet number for the selected sheets");
			this.btnAddOne.UseVisualStyleBackColor = false;
			this.btnAddOne.Click += new System.EventHandler(this.btnAddOne_Click);
			// 
			// btnSubtractOne
			// 
			this.btnSubtractOne.BackColor = System.Drawing.SystemColors.Control;
			this.btnSubtractOne.Image = ((System.Drawing.Image)(resources.GetObject("btnSubtractOne.Image")));
			this.btnSubtractOne.Location = new System.Drawing.Point(40, 3);
			this.btnSubtractOne.Name = "btnSubtractOne";
			this.btnSubtractOne.Size = new System.Drawing.Size(28, 26);
			this.btnSubtractOne.TabIndex = 8;
			this.toolTip1.SetToolTip(this.btnSubtractOne, "Decrement the sheet number for the selected sheets");
			this.btnSubtractOne.UseVisualStyleBackColor = false;
			this.btnSubtractOne.Click += new System.EventHandler(this.btnSubtractOne_Click);
			// 
			// panel5
			// 
			this.panel5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.panel5.BackColor = System.Drawing.Color.LightSteelBlue;
			this.panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel5.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnSheetOrder,
																				 this.chkAutoNumber,
																				 this.btnAutoNumber});
			this.panel5.Location = new System.Drawing.Point(270, -2);
			this.panel5.Name = "panel5";
			this.panel5.Size = new System.Drawing.Size(432, 38);
			this.panel5.TabIndex = 15;
			// 
			// btnSheetOrder
			// 
			this.btnSheetOrder.BackColor = System.Drawing.SystemColors.Control;
			this.btnSheetOrder.Enabled = false;
			this.btnSheetOrder.Location = new System.Drawing.Point(27, 5);
			this.btnSheetOrder.Name = "btnSheetOrder";
			this.btnSheetOrder.Size = new System.Drawing.Size(80, 23);
			this.btnSheetOrder.TabIndex = 13;
			this.btnSheetOrder.Tag = "";
			this.btnSheetOrder.Text = "Sheet Order";
			this.toolTip1.SetToolTip(this.btnSheetOrder, "Set the sheet set ordering for all sheets");
			this.btnSheetOrder.UseVisualStyleBackColor = false;
			this.btnSheetOrder.Click += new System.EventHandler(this.btnSheetOrder_Click);
			// 
			// chkAutoNumber
			// 
			this.chkAutoNumber.Location = new System.Drawing.Point(8, 4);
			this.chkAutoNumber.Name = "chkAutoNumber";
			this.chkAutoNumber.Size = new System.Drawing.Size(16, 24);
			this.chkAutoNumber.TabIndex = 12;
			this.toolTip1.SetToolTip(this.chkAutoNumber, "Enable/Disable Auto Numbering Mode");
			this.chkAutoNumber.CheckedChanged += new System.EventHandler(this.chkAutoNumber_CheckedChanged);
			// 
			// btnAutoNumber
			// 
			this.btnAutoNumber.BackColor = System.Drawing.SystemColors.Control;
			this.btnAutoNumber.Enabled = false;
			this.btnAutoNumber.Location = new System.Drawing.Point(111, 5);
			this.btnAutoNumber.Name = "btnAutoNumber";
			this.btnAutoNumber.Size = new System.Drawing.Size(80, 23);
			this.btnAutoNumber.TabIndex = 14;
			this.btnAutoNumber.Tag = "";
			this.btnAutoNumber.Text = "Auto Number";
			this.toolTip1.SetToolTip(this.btnAutoNumber, "Apply sheet numbers based on Sheet Set Ordering");
			this.btnAutoNumber.UseVisualStyleBackColor = false;
			this.btnAutoNumber.Click += new System.EventHandler(this.btnAutoNumber_Click);
			// 
			// txtSheetCount
			// 
			this.txtSheetCount.Location = new System.Drawing.Point(424, 11);
			this.txtSheetCount.Name = "txtSheetCount";
			this.txtSheetCount.Size = new System.Drawing.Size(64, 20);
			this.txtSheetCount.TabIndex = 4;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(384, 15);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(40, 16);
			this.label1.TabIndex = 5;
			this.label1.Text = "Count:";
			// 
			// cboComponents
			// 
			this.cboComponents.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboComponents.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.cboComponents.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cboComponents.Location = new System.Drawing.Point(8, 8);
			this.cboComponents.Name = "cboComponents";
			this.cboComponents.Size = new System.Drawing.Size(360, 24);
			this.cboComponents.TabIndex = 3;
			this.cboComponents.SelectedIndexChanged += new System.EventHandler(this.cboComponents_SelectedIndexChanged);
			// 
			// dataGrid1
			// 
			this.dataGrid1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.dataGrid1.CaptionText = "Sheets";
			this.dataGrid1.DataMember = "";
			this.dataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGrid1.Location = new System.Drawing.Point(8, 40);
			this.dataGrid1.Name = "dataGrid1";
			this.dataGrid1.Size = new System.Drawing.Size(677, 352);
			this.dataGrid1.TabIndex = 2;
			this.dataGrid1.DoubleClick += new System.EventHandler(this.dataGrid1_DoubleClick);
			this.dataGrid1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dataGrid1_MouseUp);
			// 
			// NavigatorView
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel2,
																		  this.splitter1});
			this.Name = "NavigatorView";
			this.Size = new System.Drawing.Size(700, 432);
			this.VisibleChanged += new System.EventHandler(this.NavigatorView_VisibleChanged);
			this.panel2.ResumeLayout(false);
			this.panel2.PerformLayout();
			this.panRenumButtons.ResumeLayout(false);
			this.panel4.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.panel3.ResumeLayout(false);
			this.panel5.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dataGrid1)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		internal void SelectAll()
		{
			try
			{	
				// A DataSource that is not a DataView makes this cast throw, and the empty catch
				// swallows that and any later error; an empty view simply skips the loop.
				DataView dv = (DataView)dataGrid1.DataSource;
				for (int i=dv.Count - 1; i >= 0; i--)	
				{
					dataGrid1.Select(i);
				}	// for do
			}	
			catch
			{
			}

		}

		internal void SelectByPrefix()
		{
			try
			{	
				// Uses the grid's current row to read SheetNumber, derives its prefix, and leaves
				// the matching to App.Renumbering. With no valid current row the indexer throws
				// and the catch hides it.
				DataView dv = (DataView)dataGrid1.DataSource;
				int i = dataGrid1.CurrentRowIndex;
				string snum = dv[i].Row["SheetNumber"].ToString();
				string prefix = App.SheetInfo.GetSheetNumberPrefix(snum);
				App.Renumbering.SelectByPrefix(prefix);			
			}	
			catch
			{
			}

		}

		internal void SelectNone()
		{
			try
			{	
				DataView dv = (DataView)dataGrid1.DataSource;
				for (int i=dv.Count - 1; i >= 0; i--)	
				{
					dataGrid1.UnSelect(i);
				}	// for do
			}	
			catch
			{
			}

		}
		
		internal void DoLayout()
		{
			// navigator spreadsheet
			DataSet ds = App.NavigatorDataSet;
			// A new view is built on every call, so any earlier sort or RowFilter is dropped; the
			// combo rebuilt at the end puts the filter back to all sheets.
			DataView dv = new DataView(ds.Tables["SheetMetadata"]);
			 
			dv.AllowNew = false;
			dv.AllowDelete = false;
			dv.Sort = "SheetNumberDisplay";
			
			dataGrid1.DataSource = dv;
			// Only the revise checkbox column is editable; every text column below is ReadOnly, so
			// this switch matters only in revision mode.
			if (App.MainForm.RevisionMode)
			{
				dataGrid1.ReadOnly = false;
			}
			else
			{
				dataGrid1.ReadOnly = true;
			}

			// create and set the datagrid table
			DataGridTableStyle dgts = new DataGridTableStyle();
			// The style applies only because this name matches the table that the view is bound
			// to.
			dgts.MappingName = "SheetMetadata";
			dgts.RowHeadersVisible = true;
			dgts.AllowSorting = true;
			dgts.AlternatingBackColor = System.Drawing.Color.Azure;

			// create the revise column
			if (App.MainForm.RevisionMode)
			{
				DataGridBoolColumn dgbc = new DataGridBoolColumn();
				dgbc.MappingName = "SelectedForRevision";
				dgbc.HeaderText = "Revise";
				dgbc.Width = 70;
				dgbc.Alignment = HorizontalAlignment.Center;
				dgbc.ReadOnly = false;
				// AllowNull false makes the checkbox two-state instead of allowing a third null
				// state.
				dgbc.AllowNull = false;
				dgts.GridColumnStyles.Add(dgbc);
			}

			DataGridColoredTextBoxColumn dggc;

			// create the sheetset position column
			if (App.MainForm.RenumberingMode && chkAutoNumber.Checked)
			{	
				dggc = new DataGridColoredTextBoxColumn();
				dggc.MappingName = "SheetSetPosition";
				dggc.HeaderText = "Sheet Set Ordering";
				dggc.Width = 170;
				dggc.Alignment = HorizontalAlignment.Left;
				dggc.ReadOnly = true;
				dgts.GridColumnStyles.Add(dggc);
			}

			// create the sheet number display column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "SheetNumberDisplay";
			dggc.HeaderText = "Sheet";
			dggc.Width = 70;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the sheet revision column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "SheetRevision";
			dggc.HeaderText = "Rev";
			dggc.Width = 30;
			dggc.Alignment = HorizontalAlignment.Center;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);
			
			// create the sheet description column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "SheetDescription";
			dggc.HeaderText = "Sheet Description";
			dggc.Width = 200;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the file format column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "FileFormat";
			dggc.HeaderText = "Format";
			dggc.Width = 60;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the digital signature column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "DigitalSignature";
			dggc.HeaderText = "Signed";
			dggc.Width = 60;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the filename column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "Filename";
			dggc.HeaderText = "Filename";
			dggc.Width = 300;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the model column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "ModelName";
			dggc.HeaderText = "Model";
			dggc.Width = 120;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);
						
			// create the State Road No column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "StateRoadNumber";
			dggc.HeaderText = "Road No.";
			dggc.Width = 70;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the Project Description column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "ProjectDescription";
			dggc.HeaderText = "Project Description";
			dggc.Width = 300;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the FPI1 column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "FPI1";
			dggc.HeaderText = "FPI 1";
			dggc.Width = 110;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the County1 column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "County1";
			dggc.HeaderText = "County 1";
			dggc.Width = 110;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// create the Sheet Component column
			dggc = new DataGridColoredTextBoxColumn();
			dggc.MappingName = "SheetComponent";
			dggc.HeaderText = "Component";
			dggc.Width = 160;
			dggc.Alignment = HorizontalAlignment.Left;
			dggc.ReadOnly = true;
			dgts.GridColumnStyles.Add(dggc);

			// The styles collection rejects a second style with the same MappingName, so the old
			// one must be cleared before adding.
			dataGrid1.TableStyles.Clear();
			dataGrid1.TableStyles.Add(dgts);

			dataGrid1.Refresh();

			BuildComponentsCombo(dv);
		}

		/// <summary>
		/// Builds keys of the form "sequence,component" from every table row (not just filtered
		/// rows), keeps the distinct ones, sorts them as strings, then strips everything up to the
		/// first comma. For example, rows (2,Roadway), (1,Drainage), (2,Roadway) give keys
		/// "2,Roadway" and "1,Drainage", which sort to Drainage then Roadway. Because the sort is
		/// by string, sequence "10" comes before "2", and a component listed with two sequences
		/// appears twice.
		/// </summary>
		internal void BuildComponentsCombo(DataView dv)
		{
			cboComponents.Text = "";
			cboComponents.Items.Clear();
			cboComponents.Items.Add("** All Sheets **");
			
			ArrayList a = new ArrayList();
			string val1, val2, val3;
			bool found;
			foreach (DataRow dr in dv.Table.Rows)
			{
				val1 = dr["SheetComponent"].ToString();
				val2 = dr["SheetComponentSequence"].ToString();
				val3 = val2 + "," + val1;

				found = false;
				foreach (Object o in a)
				{
					if ((string)o == val3)
					{
						found = true;
					}
				}

				if (!found)
				{
					a.Add(val3);
				}
			}
			
			a.Sort();
			string s;
			int slpos;
			foreach (Object o in a)
			{
				s = (string)o;
				slpos = s.IndexOf(",");
				s = s.Substring(slpos + 1);
				cboComponents.Items.Add(s);
			}

			// Items.Clear left the index at -1, so moving to 0 raises SelectedIndexChanged, which
			// clears the filter and sets the count.
			cboComponents.SelectedIndex = 0;
			cboComponents.Refresh();
		}

		internal void SetAutoNumberingMode(bool mode)
		{
			// Setting Checked raises CheckedChanged only when the value actually changes, and that
			// handler relays out the grid.
			chkAutoNumber.Checked = mode;
		}

		private void dataGrid1_CurrentCellChanged(object sender, System.EventArgs e)
		{
			// restrict cell selection to the Select column, 
			// by resetting current cell back to first cell in current row
			int row;
			int column;

			DataGridCell dgCell = dataGrid1.CurrentCell;
			row = dgCell.RowNumber;

			dgCell = dataGrid1.CurrentCell;
			column = dgCell.ColumnNumber;

			// Setting CurrentCell raises this handler again, but the column is then 1, so the
			// reset happens only once.
			if (column != 1)
			{
				dataGrid1.CurrentCell = new DataGridCell(row, 1);
			}

			dataGrid1.Select(dataGrid1.CurrentCell.RowNumber);
			
		}

		private void dataGrid1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			Point pt = new Point(e.X, e.Y);
			DataGrid.HitTestInfo hti = dataGrid1.HitTest(pt);

			if (hti.Type == DataGrid.HitTestType.Cell)
			{
				dataGrid1.CurrentCell = new DataGridCell(hti.Row, hti.Column);
				dataGrid1.Select(hti.Row);
				// TableStyles[0] is the single style added by DoLayout, and the hit-test column
				// indexes its column styles directly. The revise column exists only in revision
				// mode, so the dialog can only open then.
				if (dataGrid1.TableStyles[0].GridColumnStyles[hti.Column].MappingName == "SelectedForRevision")
				{
					// launch revision mode form
					this.CurrentDataView = (DataView)dataGrid1.DataSource;
					this.CurrentRow = hti.Row;

					BRIVABEX.SheetInfo.ChildForms.RevisionDescriptionDialog f = new ChildForms.RevisionDescriptionDialog(App);
					App.ShowChildForm(f);
				}
			}
		}

		private void cboComponents_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DataView dv = (DataView)dataGrid1.DataSource;
			// CurrentRows leaves out deleted rows, so the count below covers only live rows.
			dv.RowStateFilter = DataViewRowState.CurrentRows;
			
			if (cboComponents.SelectedIndex > 0)
			{
				// Index 0 is the "All Sheets" entry. Doubling quotes escapes them in the filter
				// expression, so Owner's becomes 'Owner''s'.
				dv.RowFilter = "SheetComponent = '" + cboComponents.Text.Replace("'", "''") + "'";
			}
			else
			{
				dv.RowFilter = "";			
			}
			
			int count = dv.Count;
			dataGrid1.Refresh();

			txtSheetCount.Text = count.ToString();
			txtSheetCount.Refresh();
		}

		private void NavigatorView_VisibleChanged(object sender, System.EventArgs e)
		{
			// Runs both when the view is shown and when it is hidden.
			App.MainForm.statusBarMsgPanel.Text = "";
		}

		private void btnEditSheet_Click(object sender, System.EventArgs e)
		{	
			App.Renumbering.EditSheets();
		}

		private void btnEditSheetPrefix_Click(object sender, System.EventArgs e)
		{
			App.Renumbering.EditSheetsPrefix();
		}

		private void btnAddOne_Click(object sender, System.EventArgs e)
		{	
			App.Renumbering.MoveSheets(BRIVABEX.SheetInfo.Methods.Renumbering.MoveSheetsDirection.Add);
		}

		private void btnSubtractOne_Click(object sender, System.EventArgs e)
		{	
			App.Renumbering.MoveSheets(BRIVABEX.SheetInfo.Methods.Renumbering.MoveSheetsDirection.Subtract);
		}

		private void btnInsertGaps_Click(object sender, System.EventArgs e)
		{
			ChildForms.InsertSheets d = new ChildForms.InsertSheets(App);
			App.ShowChildForm(d);
		}

		private void btnRemoveGaps_Click(object sender, System.EventArgs e)
		{
			ChildForms.RemoveSheets d = new ChildForms.RemoveSheets(App);
			App.ShowChildForm(d);
		}

		private void btnSequence_Click(object sender, System.EventArgs e)
		{
			ChildForms.SequenceSheets d = new ChildForms.SequenceSheets(App);
			App.ShowChildForm(d);
		}

		private void chkAutoNumber_CheckedChanged(object sender, System.EventArgs e)
		{
			string sortby = "";
			if (chkAutoNumber.Checked == true)
			{
				btnSheetOrder.Enabled = true;
				btnAutoNumber.Enabled = true;
				sortby = "SheetSetPosition";
				App.MainForm.SetAutoNumberingMode(true);
			}
			else
			{
				btnSheetOrder.Enabled = false;
				btnAutoNumber.Enabled = false;
				sortby = "SheetNumberDisplay";
				App.MainForm.SetAutoNumberingMode(false);
			}

			// DoLayout resets the sort to SheetNumberDisplay and recreates the view, so the chosen
			// sort must be applied afterwards.
			DoLayout();
			
			DataView dv = (DataView)dataGrid1.DataSource;
			dv.Sort = sortby;

			dataGrid1.Select(0);
		}

		private void btnSheetOrder_Click(object sender, System.EventArgs e)
		{
			ChildForms.AutoNumberSheetOrder d = new ChildForms.AutoNumberSheetOrder(App);
			App.ShowChildForm(d);
		}

		private void btnAutoNumber_Click(object sender, System.EventArgs e)
		{
			ChildForms.AutoNumberSheets d = new ChildForms.AutoNumberSheets(App);
			App.ShowChildForm(d);
		}

		private void dataGrid1_DoubleClick(object sender, EventArgs e)
		{
			int row = -1;
			DataView dv = null;
			string path = "";
			try
			{
				
				row = dataGrid1.CurrentRowIndex;
				dv = (DataView) dataGrid1.DataSource;
				if (dv == null) { return; }
				
				path = App.MainForm.NavigatorRootProjectFolder;
				// The root folder is joined without adding a separator, so it must end with one:
				// root "C:\proj\" plus "plans/s1.dgn" gives "C:\proj\plans\s1.dgn" after the slash
				// replacement.
				path += dv[row]["Filename"].ToString();
				path = path.Replace("/", @"\");
				if (!File.Exists(path))
				{
					App.ShowMessageBox("File not found: \n\n" + path);
					return;
				}
			}
			catch (Exception ex)
			{
				App.ShowMessageBox("Unable to open selected design file. \n\n" + ex.Message);
				return;
			}
			this.OpenDgnFile = path;
			this.OpenDgnModel = "";
			try
			{
				// Read in its own try so that a missing model column still lets the file open.
				this.OpenDgnModel = dv[row]["ModelName"].ToString();
			}
			catch {}

			App.SaveMainFormLocation();
			App.SavedMainFormLocation = App.MainFormLocation;
			// The main form's location is saved first and then moved off-screen to (-1000,-1000)
			// before the open request is sent.
			App.MainForm.Location = new Point(-1000, -1000);
			string msg = App.SendMessage("OpenMicroStationDesignFile:" + this.OpenDgnFile);
			// An empty reply is taken as success; any other text is shown as the error and no
			// polling starts.
			if (msg != "")
			{
				MessageBox.Show("Unable to open original design file: " + msg +  "\n\n" + this.OpenDgnFile);
			}
			else
			{
				this.FailCount = 0;
				// A new 100 ms timer is created for each successful request, and its tick handler
				// restarts it as needed.
				this.OpenDgnTimer = new System.Windows.Forms.Timer();
				this.OpenDgnTimer.Interval = 100;
				this.OpenDgnTimer.Tick += new System.EventHandler(this.OpenDgnTimer_Tick);
				this.OpenDgnTimer.Start();
			}
		}

		private void OpenDgnTimer_Tick(object sender, System.EventArgs e)
		{
			// Stopping first keeps ticks from overlapping while SendMessage waits for a reply.
			this.OpenDgnTimer.Stop();

			string msg1 = App.SendMessage("OpenMicroStationDesignFile_Finished");
			if (msg1 == "")
			{
				// MicroStation is busy
				this.FailCount += 1;
				// Up to 50 empty replies are retried, about five seconds of 100 ms waits plus call
				// time; the next one shows an error and exits the application.
				if (this.FailCount <= 50)
				{
					this.OpenDgnTimer.Start();
				}
				else
				{
					App.ShowMessageBox("Unable to open selected design file.");
					App.ExitApplication();
				}
			}
			else if (msg1 == "False")
			{
				// not finished
				this.OpenDgnTimer.Start();
			}
			else
			{
				// open the selected model
				App.PostMessage("OpenMicroStationModel:" + this.OpenDgnModel);
			}
		}

	}
}
