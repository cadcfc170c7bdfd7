/*
 * Provides a dialog for editing chosen fields on all sheets selected in the navigator grid at
 * once. On Load it copies the grid's selection into each row's "Selected" column, fills the
 * signature and engineering-record lists, and runs DoLayout. Ticking an entry in the "Fields To
 * Update" list enables the matching input through DoLayout, and unticking clears it. Apply writes
 * every ticked field into each selected row and rewrites sheet numbers. It marks rows whose sheet
 * component would change, restores the grid selection, and then recomputes component data for
 * marked rows. The navigator dataset, grid and settings are all reached through the shared App
 * object.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

namespace BRIVABEX.SheetInfo.ChildForms
{
	internal class RenumberingEditSheets : System.Windows.Forms.Form
	{
		/// <summary>
		/// Shared application object; the navigator data, grid, settings and message boxes are all
		/// reached through it.
		/// </summary>
		private Application		App;
		private DataSet			DS;
		private DataGrid		DG;
		/// <summary>
		/// The grid's DataSource; row index i in this view is matched against grid row i in both
		/// FormLoad and ApplyChanges.
		/// </summary>
		private DataView		DV;
		/// <summary>
		/// Count taken once in FormLoad; used in the title and the confirmation text, never
		/// recounted.
		/// </summary>
		private int				SelectedCount;


		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label lblSheetRevision;
		private System.Windows.Forms.CheckBox chkAllowPlot;
		private System.Windows.Forms.ComboBox cboSheetRevision;
		private System.Windows.Forms.Label lblDigitalSignature;
		private System.Windows.Forms.ComboBox cboDigitalSignature;
		private System.Windows.Forms.TextBox txtProjectDescription2;
		private System.Windows.Forms.CheckBox chkObsolete;
		private System.Windows.Forms.TextBox txtSheetNumber;
		private System.Windows.Forms.Label lblSheetNumber;
		private System.Windows.Forms.TextBox txtRoadNumber;
		private System.Windows.Forms.Label lblRoadNumber;
		private System.Windows.Forms.ComboBox cboCounty1;
		private System.Windows.Forms.Label lblCounty1;
		private System.Windows.Forms.ComboBox cboCounty2;
		private System.Windows.Forms.Label lblCounty2;
		private System.Windows.Forms.TextBox txtFPI1;
		private System.Windows.Forms.TextBox txtFPI2;
		private System.Windows.Forms.Label lblFPI1;
		private System.Windows.Forms.Label lblFPI2;
		private System.Windows.Forms.TextBox txtSheetDescription1;
		private System.Windows.Forms.TextBox txtSheetDescription2;
		private System.Windows.Forms.Label lblSheetDescription;
		private System.Windows.Forms.TextBox txtProjectDescription1;
		private System.Windows.Forms.Label lblProjectDescription;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.CheckedListBox checkedListBox1;
		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Panel panCheckedListBox;
		private System.Windows.Forms.ComboBox cboEngineeringRecord;
		private System.Windows.Forms.Label lblEngineeringRecord;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		internal RenumberingEditSheets( Application app )
		{
			// Stored before InitializeComponent, because the Load, Activated and Closed handlers
			// wired there all call through App.
			App = app;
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RenumberingEditSheets));
			this.panel1 = new System.Windows.Forms.Panel();
			this.lblEngineeringRecord = new System.Windows.Forms.Label();
			this.cboEngineeringRecord = new System.Windows.Forms.ComboBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.lblSheetRevision = new System.Windows.Forms.Label();
			this.chkAllowPlot = new System.Windows.Forms.CheckBox();
			this.cboSheetRevision = new System.Windows.Forms.ComboBox();
			this.lblDigitalSignature = new System.Windows.Forms.Label();
			this.cboDigitalSignature = new System.Windows.Forms.ComboBox();
			this.txtProjectDescription2 = new System.Windows.Forms.TextBox();
			this.chkObsolete = new System.Windows.Forms.CheckBox();
			this.txtSheetNumber = new System.Windows.Forms.TextBox();
			this.lblSheetNumber = new System.Windows.Forms.Label();
			this.txtRoadNumber = new System.Windows.Forms.TextBox();
			this.lblRoadNumber = new System.Windows.Forms.Label();
			this.cboCounty1 = new System.Windows.Forms.ComboBox();
			this.lblCounty1 = new System.Windows.Forms.Label();
			this.cboCounty2 = new System.Windows.Forms.ComboBox();
			this.lblCounty2 = new System.Windows.Forms.Label();
			this.txtFPI1 = new System.Windows.Forms.TextBox();
			this.txtFPI2 = new System.Windows.Forms.TextBox();
			this.lblFPI1 = new System.Windows.Forms.Label();
			this.lblFPI2 = new System.Windows.Forms.Label();
			this.txtSheetDescription1 = new System.Windows.Forms.TextBox();
			this.txtSheetDescription2 = new System.Windows.Forms.TextBox();
			this.lblSheetDescription = new System.Windows.Forms.Label();
			this.txtProjectDescription1 = new System.Windows.Forms.TextBox();
			this.lblProjectDescription = new System.Windows.Forms.Label();
			this.btnApply = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.panel2 = new System.Windows.Forms.Panel();
			this.panCheckedListBox = new System.Windows.Forms.Panel();
			this.checkedListBox1 = new System.Windows.Forms.CheckedListBox();
			this.label1 = new System.Windows.Forms.Label();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.panCheckedListBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				this.lblEngineeringRecord,
																				this.cboEngineeringRecord,
																				this.groupBox1,
																				this.lblSheetRevision,
																				this.chkAllowPlot,
																				this.cboSheetRevision,
																				this.lblDigitalSignature,
																				this.cboDigitalSignature,
																				this.txtProjectDescription2,
																				this.chkObsolete,
																				this.txtSheetNumber,
																				this.lblSheetNumber,
																				this.txtRoadNumber,
																				this.lblRoadNumber,
																				this.cboCounty1,
																				this.lblCounty1,
																				this.cboCounty2,
																				this.lblCounty2,
																				this.txtFPI1,
																				this.txtFPI2,
																				this.lblFPI1,
																				this.lblFPI2,
																				this.txtSheetDescription1,
																				this.txtSheetDescription2,
																				this.lblSheetDescription,
																				this.txtProjectDescription1,
																				this.lblProjectDescription,
																				this.btnApply,
																				this.btnCancel});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Location = new System.Drawing.Point(168, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(496, 286);
			this.panel1.TabIndex = 3;
			// 
			// lblEngineeringRecord
			// 
			this.lblEngineeringRecord.Location = new System.Drawing.Point(184, 234);
			this.lblEngineeringRecord.Name = "lblEngineeringRecord";
			this.lblEngineeringRecord.Size = new System.Drawing.Size(164, 14);
			this.lblEngineeringRecord.TabIndex = 154;
			this.lblEngineeringRecord.Text = "Add Engineering Record Cell";
			// 
			// cboEngineeringRecord
			// 
			this.cboEngineeringRecord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboEngineeringRecord.Location = new System.Drawing.Point(186, 250);
			this.cboEngineeringRecord.Name = "cboEngineeringRecord";
			this.cboEngineeringRecord.Size = new System.Drawing.Size(171, 21);
			this.cboEngineeringRecord.TabIndex = 153;
			// 
			// groupBox1
			// 
			this.groupBox1.Location = new System.Drawing.Point(365, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(3, 263);
			this.groupBox1.TabIndex = 152;
			this.groupBox1.TabStop = false;
			// 
			// lblSheetRevision
			// 
			this.lblSheetRevision.Location = new System.Drawing.Point(376, 16);
			this.lblSheetRevision.Name = "lblSheetRevision";
			this.lblSheetRevision.Size = new System.Drawing.Size(58, 14);
			this.lblSheetRevision.TabIndex = 149;
			this.lblSheetRevision.Text = "Revision";
			// 
			// chkAllowPlot
			// 
			this.chkAllowPlot.Location = new System.Drawing.Point(380, 72);
			this.chkAllowPlot.Name = "chkAllowPlot";
			this.chkAllowPlot.Size = new System.Drawing.Size(74, 18);
			this.chkAllowPlot.TabIndex = 13;
			this.chkAllowPlot.Text = "Allow Plot";
			// 
			// cboSheetRevision
			// 
			this.cboSheetRevision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSheetRevision.Enabled = false;
			this.cboSheetRevision.Items.AddRange(new object[] {
																  "00",
																  "01",
																  "02",
																  "03",
																  "04",
																  "05",
																  "06",
																  "07",
																  "08",
																  "09",
																  "10",
																  "11",
																  "12",
																  "13",
																  "14",
																  "15",
																  "16",
																  "17",
																  "18",
																  "19",
																  "20"});
			this.cboSheetRevision.Location = new System.Drawing.Point(378, 30);
			this.cboSheetRevision.Name = "cboSheetRevision";
			this.cboSheetRevision.Size = new System.Drawing.Size(52, 21);
			this.cboSheetRevision.TabIndex = 12;
			// 
			// lblDigitalSignature
			// 
			this.lblDigitalSignature.Location = new System.Drawing.Point(3, 234);
			this.lblDigitalSignature.Name = "lblDigitalSignature";
			this.lblDigitalSignature.Size = new System.Drawing.Size(122, 14);
			this.lblDigitalSignature.TabIndex = 148;
			this.lblDigitalSignature.Text = "Digital Signature Note";
			// 
			// cboDigitalSignature
			// 
			this.cboDigitalSignature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboDigitalSignature.Location = new System.Drawing.Point(5, 250);
			this.cboDigitalSignature.Name = "cboDigitalSignature";
			this.cboDigitalSignature.Size = new System.Drawing.Size(171, 21);
			this.cboDigitalSignature.TabIndex = 11;
			// 
			// txtProjectDescription2
			// 
			this.txtProjectDescription2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtProjectDescription2.Location = new System.Drawing.Point(5, 204);
			this.txtProjectDescription2.MaxLength = 60;
			this.txtProjectDescription2.Name = "txtProjectDescription2";
			this.txtProjectDescription2.Size = new System.Drawing.Size(350, 20);
			this.txtProjectDescription2.TabIndex = 10;
			this.txtProjectDescription2.Text = "";
			// 
			// chkObsolete
			// 
			this.chkObsolete.Location = new System.Drawing.Point(380, 102);
			this.chkObsolete.Name = "chkObsolete";
			this.chkObsolete.Size = new System.Drawing.Size(78, 21);
			this.chkObsolete.TabIndex = 14;
			this.chkObsolete.Text = "Obsolete";
			// 
			// txtSheetNumber
			// 
			this.txtSheetNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtSheetNumber.Location = new System.Drawing.Point(5, 31);
			this.txtSheetNumber.MaxLength = 8;
			this.txtSheetNumber.Name = "txtSheetNumber";
			this.txtSheetNumber.Size = new System.Drawing.Size(88, 20);
			this.txtSheetNumber.TabIndex = 1;
			this.txtSheetNumber.Text = "";
			// 
			// lblSheetNumber
			// 
			this.lblSheetNumber.Location = new System.Drawing.Point(3, 16);
			this.lblSheetNumber.Name = "lblSheetNumber";
			this.lblSheetNumber.Size = new System.Drawing.Size(92, 14);
			this.lblSheetNumber.TabIndex = 139;
			this.lblSheetNumber.Text = "Sheet Number";
			// 
			// txtRoadNumber
			// 
			this.txtRoadNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtRoadNumber.Location = new System.Drawing.Point(5, 72);
			this.txtRoadNumber.MaxLength = 7;
			this.txtRoadNumber.Name = "txtRoadNumber";
			this.txtRoadNumber.Size = new System.Drawing.Size(88, 20);
			this.txtRoadNumber.TabIndex = 4;
			this.txtRoadNumber.Text = "";
			// 
			// lblRoadNumber
			// 
			this.lblRoadNumber.Location = new System.Drawing.Point(3, 58);
			this.lblRoadNumber.Name = "lblRoadNumber";
			this.lblRoadNumber.Size = new System.Drawing.Size(96, 14);
			this.lblRoadNumber.TabIndex = 140;
			this.lblRoadNumber.Text = "Road Number";
			// 
			// cboCounty1
			// 
			this.cboCounty1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounty1.Items.AddRange(new object[] {
															"",
															"ALACHUA",
															"BAKER",
															"BAY",
															"BRADFORD",
															"BREVARD",
															"BROWARD",
															"CALHOUN",
															"CHARLOTTE",
															"CITRUS",
															"CLAY",
															"COLLIER",
															"COLUMBIA",
															"DESOTO",
															"DIXIE",
															"DUVAL",
															"ESCAMBIA",
															"FLAGLER",
															"FRANKLIN",
															"GADSDEN",
															"GILCHRIST",
															"GLADES",
															"GULF",
															"HAMILTON",
															"HARDEE",
															"HENDRY",
															"HERNANDO",
															"HIGHLANDS",
															"HILLSBOROUGH",
															"HOLMES",
															"INDIAN RIVER",
															"JACKSON",
															"JEFFERSON",
															"LAFAYETTE",
															"LAKE",
															"LEE",
															"LEON",
															"LEVY",
															"LIBERTY",
															"MADISON",
															"MANATEE",
															"MARION",
															"MARTIN",
															"MIAMI-DADE",
															"MONROE",
															"NASSAU",
															"OKALOOSA",
															"OKEECHOBEE",
															"ORANGE",
															"OSCEOLA",
															"PALM BEACH",
															"PASCO",
															"PINELLAS",
															"POLK",
															"PUTNAM",
															"SANTA ROSA",
															"SARASOTA",
															"SEMINOLE",
															"ST. JOHNS",
															"ST. LUCIE",
															"SUMTER",
															"SUWANNEE",
															"TAYLOR",
															"UNION",
															"VOLUSIA",
															"WAKULLA",
															"WALTON",
															"WASHINGTON"});
			this.cboCounty1.Location = new System.Drawing.Point(231, 31);
			this.cboCounty1.Name = "cboCounty1";
			this.cboCounty1.Size = new System.Drawing.Size(126, 21);
			this.cboCounty1.Sorted = true;
			this.cboCounty1.TabIndex = 3;
			// 
			// lblCounty1
			// 
			this.lblCounty1.Location = new System.Drawing.Point(231, 16);
			this.lblCounty1.Name = "lblCounty1";
			this.lblCounty1.Size = new System.Drawing.Size(64, 14);
			this.lblCounty1.TabIndex = 141;
			this.lblCounty1.Text = "County 1";
			// 
			// cboCounty2
			// 
			this.cboCounty2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounty2.Items.AddRange(new object[] {
															"",
															"ALACHUA",
															"BAKER",
															"BAY",
															"BRADFORD",
															"BREVARD",
															"BROWARD",
															"CALHOUN",
															"CHARLOTTE",
															"CITRUS",
															"CLAY",
															"COLLIER",
															"COLUMBIA",
															"DESOTO",
															"DIXIE",
															"DUVAL",
															"ESCAMBIA",
															"FLAGLER",
															"FRANKLIN",
															"GADSDEN",
															"GILCHRIST",
															"GLADES",
															"GULF",
															"HAMILTON",
															"HARDEE",
															"HENDRY",
															"HERNANDO",
															"HIGHLANDS",
															"HILLSBOROUGH",
															"HOLMES",
															"INDIAN RIVER",
															"JACKSON",
															"JEFFERSON",
															"LAFAYETTE",
															"LAKE",
															"LEE",
															"LEON",
															"LEVY",
															"LIBERTY",
															"MADISON",
															"MANATEE",
															"MARION",
															"MARTIN",
															"MIAMI-DADE",
															"MONROE",
															"NASSAU",
															"OKALOOSA",
															"OKEECHOBEE",
															"ORANGE",
															"OSCEOLA",
															"PALM BEACH",
															"PASCO",
															"PINELLAS",
															"POLK",
															"PUTNAM",
															"SANTA ROSA",
															"SARASOTA",
															"SEMINOLE",
															"ST. JOHNS",
															"ST. LUCIE",
															"SUMTER",
															"SUWANNEE",
															"TAYLOR",
															"UNION",
															"VOLUSIA",
															"WAKULLA",
															"WALTON",
															"WASHINGTON"});
			this.cboCounty2.Location = new System.Drawing.Point(231, 72);
			this.cboCounty2.Name = "cboCounty2";
			this.cboCounty2.Size = new System.Drawing.Size(126, 21);
			this.cboCounty2.Sorted = true;
			this.cboCounty2.TabIndex = 6;
			// 
			// lblCounty2
			// 
			this.lblCounty2.Location = new System.Drawing.Point(231, 58);
			this.lblCounty2.Name = "lblCounty2";
			this.lblCounty2.Size = new System.Drawing.Size(66, 14);
			this.lblCounty2.TabIndex = 142;
			this.lblCounty2.Text = "County 2";
			// 
			// txtFPI1
			// 
			this.txtFPI1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtFPI1.Location = new System.Drawing.Point(105, 31);
			this.txtFPI1.MaxLength = 14;
			this.txtFPI1.Name = "txtFPI1";
			this.txtFPI1.Size = new System.Drawing.Size(114, 20);
			this.txtFPI1.TabIndex = 2;
			this.txtFPI1.Text = "";
			this.txtFPI1.TextChanged += new System.EventHandler(this.txtFPI1_TextChanged);
			// 
			// txtFPI2
			// 
			this.txtFPI2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtFPI2.Location = new System.Drawing.Point(105, 72);
			this.txtFPI2.MaxLength = 14;
			this.txtFPI2.Name = "txtFPI2";
			this.txtFPI2.Size = new System.Drawing.Size(114, 20);
			this.txtFPI2.TabIndex = 5;
			this.txtFPI2.Text = "";
			this.txtFPI2.TextChanged += new System.EventHandler(this.txtFPI2_TextChanged);
			// 
			// lblFPI1
			// 
			this.lblFPI1.Location = new System.Drawing.Point(103, 16);
			this.lblFPI1.Name = "lblFPI1";
			this.lblFPI1.Size = new System.Drawing.Size(115, 14);
			this.lblFPI1.TabIndex = 143;
			this.lblFPI1.Text = "Financial Project ID 1";
			// 
			// lblFPI2
			// 
			this.lblFPI2.Location = new System.Drawing.Point(103, 58);
			this.lblFPI2.Name = "lblFPI2";
			this.lblFPI2.Size = new System.Drawing.Size(118, 14);
			this.lblFPI2.TabIndex = 144;
			this.lblFPI2.Text = "Financial Project ID 2";
			// 
			// txtSheetDescription1
			// 
			this.txtSheetDescription1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtSheetDescription1.Location = new System.Drawing.Point(5, 118);
			this.txtSheetDescription1.MaxLength = 60;
			this.txtSheetDescription1.Name = "txtSheetDescription1";
			this.txtSheetDescription1.Size = new System.Drawing.Size(350, 20);
			this.txtSheetDescription1.TabIndex = 7;
			this.txtSheetDescription1.Text = "";
			// 
			// txtSheetDescription2
			// 
			this.txtSheetDescription2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtSheetDescription2.Location = new System.Drawing.Point(5, 138);
			this.txtSheetDescription2.MaxLength = 60;
			this.txtSheetDescription2.Name = "txtSheetDescription2";
			this.txtSheetDescription2.Size = new System.Drawing.Size(350, 20);
			this.txtSheetDescription2.TabIndex = 8;
			this.txtSheetDescription2.Text = "";
			// 
			// lblSheetDescription
			// 
			this.lblSheetDescription.Location = new System.Drawing.Point(3, 102);
			this.lblSheetDescription.Name = "lblSheetDescription";
			this.lblSheetDescription.Size = new System.Drawing.Size(120, 14);
			this.lblSheetDescription.TabIndex = 145;
			this.lblSheetDescription.Text = "Sheet Description";
			// 
			// txtProjectDescription1
			// 
			this.txtProjectDescription1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtProjectDescription1.Location = new System.Drawing.Point(5, 184);
			this.txtProjectDescription1.MaxLength = 60;
			this.txtProjectDescription1.Name = "txtProjectDescription1";
			this.txtProjectDescription1.Size = new System.Drawing.Size(350, 20);
			this.txtProjectDescription1.TabIndex = 9;
			this.txtProjectDescription1.Text = "";
			// 
			// lblProjectDescription
			// 
			this.lblProjectDescription.Location = new System.Drawing.Point(3, 168);
			this.lblProjectDescription.Name = "lblProjectDescription";
			this.lblProjectDescription.Size = new System.Drawing.Size(160, 14);
			this.lblProjectDescription.TabIndex = 146;
			this.lblProjectDescription.Text = "Project Description";
			// 
			// btnApply
			// 
			this.btnApply.Location = new System.Drawing.Point(382, 214);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(100, 24);
			this.btnApply.TabIndex = 15;
			this.btnApply.Text = "&Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(382, 246);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(100, 24);
			this.btnCancel.TabIndex = 16;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// panel2
			// 
			this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.panCheckedListBox,
																				 this.label1});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Left;
			this.panel2.Location = new System.Drawing.Point(0, 0);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(168, 286);
			this.panel2.TabIndex = 2;
			// 
			// panCheckedListBox
			// 
			this.panCheckedListBox.BackColor = System.Drawing.Color.White;
			this.panCheckedListBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panCheckedListBox.Controls.AddRange(new System.Windows.Forms.Control[] {
																							this.checkedListBox1});
			this.panCheckedListBox.DockPadding.Left = 2;
			this.panCheckedListBox.DockPadding.Top = 2;
			this.panCheckedListBox.Location = new System.Drawing.Point(9, 31);
			this.panCheckedListBox.Name = "panCheckedListBox";
			this.panCheckedListBox.Size = new System.Drawing.Size(152, 238);
			this.panCheckedListBox.TabIndex = 153;
			// 
			// checkedListBox1
			// 
			this.checkedListBox1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.checkedListBox1.CheckOnClick = true;
			this.checkedListBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.checkedListBox1.Items.AddRange(new object[] {
																 "Sheet Number",
																 "Road Number",
																 "Financial Project ID 1",
																 "Financial Project ID 2",
																 "County 1",
																 "County 2",
																 "Sheet Description",
																 "Project Description",
																 "Digital Signature Note",
																 "Engineering Record",
																 "Revision Level",
																 "Plot Status",
																 "Obsolete Status"});
			this.checkedListBox1.Location = new System.Drawing.Point(2, 2);
			this.checkedListBox1.Name = "checkedListBox1";
			this.checkedListBox1.Size = new System.Drawing.Size(146, 225);
			this.checkedListBox1.TabIndex = 0;
			this.checkedListBox1.SelectedIndexChanged += new System.EventHandler(this.checkedListBox1_SelectedIndexChanged);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(168, 16);
			this.label1.TabIndex = 1;
			this.label1.Text = "Fields To Update";
			// 
			// RenumberingEditSheets
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(664, 286);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel1,
																		  this.panel2});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RenumberingEditSheets";
			this.Text = "Renumbering - Edit Sheets";
			this.Load += new System.EventHandler(this.RenumberingEditSheets_Load);
			this.Closed += new System.EventHandler(this.RenumberingEditSheets_Closed);
			this.Activated += new System.EventHandler(this.RenumberingEditSheets_Activated);
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.panCheckedListBox.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion 

		private void FormLoad()
		{
			SelectedCount = 0;
			// Any failure here, such as a DataSource that is not a DataView or a missing
			// "Selected" column, is swallowed and leaves SelectedCount at the value reached so
			// far.
			try
			{
				DS = App.NavigatorDataSet;
				DG = App.MainForm.NavigatorView.dataGrid1;
				DV = (DataView)DG.DataSource;
				// Every row's flag is overwritten, selected or not, so flags left from an earlier
				// use of the column do not leak into ApplyChanges.
				for(int i=0; i < DV.Count; i++)
				{
					if (DG.IsSelected(i) == true)
					{
						DV[i].Row["Selected"] = true;
						SelectedCount++;
					}
					else
					{
						DV[i].Row["Selected"] = false;
					}
				}
			}
			catch{}

			this.Text = this.Text + " - (" + SelectedCount.ToString() + ") Selected";
						
			// The combo lists are filled only here, so both drop-downs stay empty until Load runs.
			App.Settings.CreateDigitalSignaturesList(cboDigitalSignature.Items);
			App.Settings.CreateEngineeringRecordList(cboEngineeringRecord.Items);
						
			// With no entries ticked yet, this disables and clears every input.
			this.DoLayout();
			return;
		}

		/// <summary>
		/// Each index passed to GetItemCheckState follows the order of the items added to
		/// checkedListBox1; ApplyChanges uses the same indexes, so reordering the items breaks both
		/// methods.
		/// </summary>
		private void DoLayout()
		{
			if (checkedListBox1.GetItemCheckState(0) == CheckState.Checked)	{ txtSheetNumber.Enabled = true; }
			else															{ txtSheetNumber.Enabled = false; txtSheetNumber.Text = ""; }

			if (checkedListBox1.GetItemCheckState(1) == CheckState.Checked)	{ txtRoadNumber.Enabled = true; }
			else															{ txtRoadNumber.Enabled = false; txtRoadNumber.Text = ""; }

			// When FPI 1 is ticked and empty, it is prefilled from a configuration value; setting
			// Text raises txtFPI1_TextChanged, which reformats the value.
			if (checkedListBox1.GetItemCheckState(2) == CheckState.Checked)	{ txtFPI1.Enabled = true; if(txtFPI1.Text.Length<=0) { string t = App.SendMessage("ExpandConfigValue:PELTELIN_FIN"); t = t.Trim(); txtFPI1.Text = t; } }
			else															{ txtFPI1.Enabled = false; txtFPI1.Text = ""; }

			if (checkedListBox1.GetItemCheckState(3) == CheckState.Checked)	{ txtFPI2.Enabled = true; }
			else															{ txtFPI2.Enabled = false; txtFPI2.Text = ""; }

			if (checkedListBox1.GetItemCheckState(4) == CheckState.Checked)	{ cboCounty1.Enabled = true; }
			else															{ cboCounty1.Enabled = false; cboCounty1.Text = ""; }

			if (checkedListBox1.GetItemCheckState(5) == CheckState.Checked)	{ cboCounty2.Enabled = true; }
			else															{ cboCounty2.Enabled = false; cboCounty2.Text = ""; }

			if (checkedListBox1.GetItemCheckState(6) == CheckState.Checked)	{ txtSheetDescription1.Enabled = true; txtSheetDescription2.Enabled = true; }
			else															{ txtSheetDescription1.Enabled = false; txtSheetDescription2.Enabled = false; txtSheetDescription1.Text = ""; txtSheetDescription2.Text = ""; }

			if (checkedListBox1.GetItemCheckState(7) == CheckState.Checked)	{ txtProjectDescription1.Enabled = true; txtProjectDescription2.Enabled = true; }
			else															{ txtProjectDescription1.Enabled = false; txtProjectDescription2.Enabled = false; txtProjectDescription1.Text = ""; txtProjectDescription2.Text = ""; }

			// The drop-down-list combos are cleared by index rather than by Text, since their text
			// must match an item.
			if (checkedListBox1.GetItemCheckState(8) == CheckState.Checked)	{ cboDigitalSignature.Enabled = true; }
			else															{ cboDigitalSignature.Enabled = false; cboDigitalSignature.SelectedIndex = -1; } 

			if (checkedListBox1.GetItemCheckState(9) == CheckState.Checked)	{ cboEngineeringRecord.Enabled = true; }
			else															{ cboEngineeringRecord.Enabled = false; cboEngineeringRecord.SelectedIndex = -1; } 

			if (checkedListBox1.GetItemCheckState(10) == CheckState.Checked){ cboSheetRevision.Enabled = true; }
			else															{ cboSheetRevision.Enabled = false; cboSheetRevision.SelectedIndex = -1; } 

			if (checkedListBox1.GetItemCheckState(11) == CheckState.Checked){ chkAllowPlot.Enabled = true; }
			else															{ chkAllowPlot.Enabled = false; chkAllowPlot.Checked = false; } 

			if (checkedListBox1.GetItemCheckState(12) == CheckState.Checked){ chkObsolete.Enabled = true; }
			else															{ chkObsolete.Enabled = false; chkObsolete.Checked = false; } 

			return;
		}

		private void ApplyChanges()
		{
			try
			{
				string t = "This will modify the specified datafield values for the selected (";
				t = t + this.SelectedCount.ToString() + ") sheets.\n\n";
				t = t + "Select 'OK' to apply these changes.\n";
				// Only a "Cancel" result aborts; any other returned string goes on to apply the
				// changes.
				string r = App.ShowMessageBox(t, "Warning!", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, 2);
				if (r == "Cancel")
				{
					return;
				}
			}
			catch (Exception e)
			{
				App.ShowExceptionBox(e);
				return;
			}

			// Stays null until the sort is captured, so the catch block restores the sort only if
			// it was actually changed.
			string saveSort = null;
			try
			{
				string sn = this.txtSheetNumber.Text.Trim();
				string prefix = "";
				string segment = "";
				string suffix = "";
				int    i = 0;

				saveSort = DV.Sort;
				// With a sort active, writing a sort-key column such as SheetNumber would move
				// rows within the view, and index i could skip or repeat rows.
				DV.Sort = "";

				bool  bChanges = false;
				for(i=0; i < DV.Count; i++)
				{
					// Mark is reset on every row, so the second pass sees only marks set in this
					// run.
					DV[i].Row["Mark"] = false;
					if ((bool)DV[i].Row["Selected"]==true)
					{
						if(this.checkedListBox1.GetItemCheckState(1) == CheckState.Checked)
						{
							DV[i].Row["StateRoadNumber"] = this.txtRoadNumber.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(2) == CheckState.Checked)
						{
							DV[i].Row["FPI1"] = this.txtFPI1.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(3) == CheckState.Checked)
						{
							DV[i].Row["FPI2"] = this.txtFPI2.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(4) == CheckState.Checked)
						{
							DV[i].Row["County1"] = this.cboCounty1.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(5) == CheckState.Checked)
						{
							DV[i].Row["County2"] = this.cboCounty2.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(6) == CheckState.Checked)
						{
							DV[i].Row["SheetDescription1"] = this.txtSheetDescription1.Text;
							DV[i].Row["SheetDescription2"] = this.txtSheetDescription2.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(7) == CheckState.Checked)
						{
							DV[i].Row["ProjectDescription1"] = this.txtProjectDescription1.Text;
							DV[i].Row["ProjectDescription2"] = this.txtProjectDescription2.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(8) == CheckState.Checked)
						{
							DV[i].Row["DigitalSignature"] = this.cboDigitalSignature.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(9) == CheckState.Checked)
						{
							DV[i].Row["EngineeringRecord"] = this.cboEngineeringRecord.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(10) == CheckState.Checked)
						{
							DV[i].Row["SheetRevision"] = this.cboSheetRevision.Text;
						}
						if(this.checkedListBox1.GetItemCheckState(11) == CheckState.Checked)
						{
							if (this.chkAllowPlot.CheckState == CheckState.Checked)
							{
								DV[i].Row["Plot"] = true;
							}
							else
							{
								DV[i].Row["Plot"] = false;
							}
						}
						if(this.checkedListBox1.GetItemCheckState(12) == CheckState.Checked)
						{
							if (this.chkObsolete.CheckState == CheckState.Checked)
							{
								DV[i].Row["Obsolete"] = true;
							}
							else
							{
								DV[i].Row["Obsolete"] = false;
							}
						}
				        // Sheet number is handled last; it rewrites sn, which the next selected
				        // row then splits again.
				        if(this.checkedListBox1.GetItemCheckState(0) == CheckState.Checked)
						{ 
							string oldSheetComponent = DV[i].Row["SheetComponent"].ToString();
							string oldSheetNumber = DV[i].Row["SheetNumber"].ToString(); 
							string oldPrefix = App.SheetInfo.GetSheetNumberPrefix(oldSheetNumber);

							// Normalises the entered number: if the split gives prefix "A",
							// segment "007" and suffix "B", sn becomes "A-7B". A non-numeric
							// segment makes int.Parse throw, which ends in the catch. An empty
							// entry writes an empty number to every selected row.
							if(sn.Length > 0)
							{
								int v = 0;
								segment = "";
								suffix = "";
								App.SheetInfo.GetSheetNumberSegments(sn, out prefix, out segment, out suffix);
								if(prefix.Length > 0)
								{
									prefix = prefix + "-";
								}
								v = 0;
								if(segment.Length > 0)
								{
									v = int.Parse(segment);
								}
								sn = prefix + v.ToString() + suffix;
							}
							DV[i].Row["SheetNumber"] = sn;
							DV[i].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sn);

							// Rows whose component is overridden keep their component and are
							// never marked.
							bool co = (bool)DV[i].Row["SheetComponentOverride"];
							if(co == false)
							{
								prefix = App.SheetInfo.GetSheetNumberPrefix(sn);
								string filename = DV[i].Row["Filename"].ToString();
								// Builds an absolute path by turning slashes into backslashes,
								// forcing a leading backslash and prepending the project root; an
								// empty Filename throws at filename[0].
								filename = filename.Replace("/","\\");
								if (filename[0] != '\\')
								{
									filename = "\\" + filename;
								}
								filename = App.MainForm.NavigatorRootProjectFolder + filename;

								string updSheetComponent = "";
								int	   sinfd = 0;
								App.SheetInfo.GetSheetComponentInfo(sn, filename, out sinfd, out updSheetComponent);
							    if(updSheetComponent != oldSheetComponent)
								{
									// A changed component is not marked when both numbers are
									// non-empty and the prefix is unchanged.
									if (sn.Length > 0 && oldSheetNumber.Length > 0 &&
										prefix == oldPrefix)
									{
										//no change
									}
									else
									{
										DV[i].Row["Mark"] = true;
										bChanges = true;
									}
								}
							}

						}
					}
				}
				// The sort is restored before reselecting, so grid row i and view row i refer to
				// the same sheet again.
				DV.Sort = saveSort;
				for(i=0; i < DV.Count; i++)
				{
					if ((bool)DV[i].Row["Selected"]==true)
					{
						this.DG.Select(i);
					}
					else
					{
						this.DG.UnSelect(i);
					}
					// Clearing the flag here leaves no row selected for a later edit.
					DV[i].Row["Selected"] = false;
				}
				
                // Component data is rewritten only for marked rows, and only if at least one was
                // marked.
                if(bChanges == true)
				{   
					int i1 = 0;
					while(i1 < DV.Count)
					{
						// If the writes below change the view's row count, for example by moving
						// the row out of a filter, i1 is not advanced, so the row that shifted
						// into position i1 is not skipped.
						int cnt1 = DV.Count;
						if((bool)DV[i1].Row["Mark"] == true)
						{
							sn = DV[i1].Row["SheetNumber"].ToString();
							string filename = DV[i1].Row["Filename"].ToString();
							filename = filename.Replace("/","\\");
							if (filename[0] != '\\')
							{
								filename = "\\" + filename;
							}
							filename = App.MainForm.NavigatorRootProjectFolder + filename;
							string updSheetComponent = "";
							int	   sinfd = 0;
							App.SheetInfo.GetSheetComponentInfo(sn, filename, out sinfd, out updSheetComponent);
							DV[i1].Row["SheetComponentSequence"] = sinfd.ToString();
							DV[i1].Row["SheetComponent"] = updSheetComponent;
						}
						if(cnt1 == DV.Count)
						{
							i1++;
						}
					}
					// Redraws the navigator only after components were recomputed.
					App.MainForm.NavigatorView.DoLayout();

				}

			}
			catch (Exception e)
			{
				// Rows edited before the failure keep their new values; only the sort is put back.
				if (saveSort != null) DV.Sort = saveSort;
				App.ShowExceptionBox(e);
				return;
			}

			// Reached only on success, so a failed or cancelled apply leaves the dialog open.
			this.Close();
		}



		private void RenumberingEditSheets_Load(object sender, System.EventArgs e)
		{
			this.FormLoad();
		}

		private void RenumberingEditSheets_Activated(object sender, System.EventArgs e)
		{
			// Reports activation to App so it can track the active child form.
			App.ChildFormActivated();
		}

		private void RenumberingEditSheets_Closed(object sender, System.EventArgs e)
		{
			// Reports closing to App on both Apply and Cancel.
			App.ChildFormClosed();
		}


		private void checkedListBox1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The panel is invalidated and refreshed both before and after DoLayout, so the
			// enabled and cleared inputs repaint right away.
			this.checkedListBox1.Parent.Invalidate(true);
			this.checkedListBox1.Parent.Refresh();
			this.DoLayout();
			this.checkedListBox1.Parent.Invalidate(true);
			this.checkedListBox1.Parent.Refresh();
		}

		private void txtFPI1_TextChanged(object sender, System.EventArgs e)
		{
			// The caret position is kept across Format_FPI, which may adjust it through the ref
			// argument; setting Text inside this handler raises TextChanged again.
			int i = this.txtFPI1.SelectionStart;
			this.txtFPI1.Text = App.MainForm.Format_FPI(this.txtFPI1.Text, ref i);
			this.txtFPI1.SelectionStart = i;
		}

		private void txtFPI2_TextChanged(object sender, System.EventArgs e)
		{
			int i = this.txtFPI2.SelectionStart;
			this.txtFPI2.Text = App.MainForm.Format_FPI(this.txtFPI2.Text, ref i);
			this.txtFPI2.SelectionStart = i;
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
			this.ApplyChanges();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Closes without touching any rows; the "Selected" flags written by FormLoad stay set.
			this.Close();
		}
	}
}
