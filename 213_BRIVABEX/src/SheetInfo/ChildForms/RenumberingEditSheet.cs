/*
 * Edits attributes of the rows picked in the navigator grid and writes them back into the grid's
 * shared DataView. On load, FormLoad marks each view row's "Selected" column from the grid
 * selection and remembers one selected index. It then fills the drop-down lists and labels, and
 * DoLayout copies that row's values into the controls. Apply copies the control values into every
 * row flagged "Selected", normalizes a typed sheet number, and recomputes sheet component data for
 * rows it marks. It then restores the grid's sort and selection, refreshes the navigator if
 * anything was recomputed, and closes. ApplyChanges depends on the "Selected" flags that FormLoad
 * set.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Xml.Serialization;

namespace BRIVABEX.SheetInfo.ChildForms
{
	internal class RenumberingEditSheet : System.Windows.Forms.Form
	{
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
		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lblEngineeringRecord;
		private System.Windows.Forms.ComboBox cboEngineeringRecord;
		private System.Windows.Forms.ComboBox cboPrintStyle;
		private System.Windows.Forms.Label lblPrintStyle;

		private Application				App;
		private System.Data.DataSet		DS;
		/// <summary>
		/// The navigator's grid, taken from the main form; its DataSource is read as the DataView
		/// held in DV.
		/// </summary>
		private System.Windows.Forms.DataGrid	DG;
		private System.Data.DataView		DV;
		/// <summary>
		/// Index into DV in the sort order in force at load time; DoLayout and the
		/// GetSelectedIndexColumn helpers read values from this row.
		/// </summary>
		private int							SelectedIndex;
		private System.ComponentModel.Container components = null;

		internal RenumberingEditSheet(Application app)
		{
			App = app;

			InitializeComponent();
		}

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
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RenumberingEditSheet));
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
			this.lblEngineeringRecord = new System.Windows.Forms.Label();
			this.cboEngineeringRecord = new System.Windows.Forms.ComboBox();
			this.cboPrintStyle = new System.Windows.Forms.ComboBox();
			this.lblPrintStyle = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Location = new System.Drawing.Point(370, 3);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(2, 220);
			this.groupBox1.TabIndex = 179;
			this.groupBox1.TabStop = false;
			// 
			// lblSheetRevision
			// 
			this.lblSheetRevision.Location = new System.Drawing.Point(381, 8);
			this.lblSheetRevision.Name = "lblSheetRevision";
			this.lblSheetRevision.Size = new System.Drawing.Size(58, 14);
			this.lblSheetRevision.TabIndex = 178;
			this.lblSheetRevision.Text = "Revision";
			// 
			// chkAllowPlot
			// 
			this.chkAllowPlot.Location = new System.Drawing.Point(447, 21);
			this.chkAllowPlot.Name = "chkAllowPlot";
			this.chkAllowPlot.Size = new System.Drawing.Size(74, 18);
			this.chkAllowPlot.TabIndex = 11;
			this.chkAllowPlot.Text = "Allow Plot";
			// 
			// cboSheetRevision
			// 
			this.cboSheetRevision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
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
			this.cboSheetRevision.Location = new System.Drawing.Point(381, 22);
			this.cboSheetRevision.Name = "cboSheetRevision";
			this.cboSheetRevision.Size = new System.Drawing.Size(52, 21);
			this.cboSheetRevision.TabIndex = 10;
			// 
			// lblDigitalSignature
			// 
			this.lblDigitalSignature.Location = new System.Drawing.Point(380, 92);
			this.lblDigitalSignature.Name = "lblDigitalSignature";
			this.lblDigitalSignature.Size = new System.Drawing.Size(122, 14);
			this.lblDigitalSignature.TabIndex = 177;
			this.lblDigitalSignature.Text = "Digital Signature Note";
			// 
			// cboDigitalSignature
			// 
			this.cboDigitalSignature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboDigitalSignature.Location = new System.Drawing.Point(381, 106);
			this.cboDigitalSignature.Name = "cboDigitalSignature";
			this.cboDigitalSignature.Size = new System.Drawing.Size(214, 21);
			this.cboDigitalSignature.TabIndex = 14;
			// 
			// txtProjectDescription2
			// 
			this.txtProjectDescription2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtProjectDescription2.Location = new System.Drawing.Point(9, 188);
			this.txtProjectDescription2.MaxLength = 60;
			this.txtProjectDescription2.Name = "txtProjectDescription2";
			this.txtProjectDescription2.Size = new System.Drawing.Size(350, 20);
			this.txtProjectDescription2.TabIndex = 9;
			// 
			// chkObsolete
			// 
			this.chkObsolete.Location = new System.Drawing.Point(527, 21);
			this.chkObsolete.Name = "chkObsolete";
			this.chkObsolete.Size = new System.Drawing.Size(78, 18);
			this.chkObsolete.TabIndex = 12;
			this.chkObsolete.Text = "Obsolete";
			// 
			// txtSheetNumber
			// 
			this.txtSheetNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtSheetNumber.Location = new System.Drawing.Point(9, 22);
			this.txtSheetNumber.MaxLength = 8;
			this.txtSheetNumber.Name = "txtSheetNumber";
			this.txtSheetNumber.Size = new System.Drawing.Size(88, 20);
			this.txtSheetNumber.TabIndex = 0;
			// 
			// lblSheetNumber
			// 
			this.lblSheetNumber.Location = new System.Drawing.Point(8, 8);
			this.lblSheetNumber.Name = "lblSheetNumber";
			this.lblSheetNumber.Size = new System.Drawing.Size(82, 14);
			this.lblSheetNumber.TabIndex = 169;
			this.lblSheetNumber.Text = "Sheet Number";
			// 
			// txtRoadNumber
			// 
			this.txtRoadNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtRoadNumber.Location = new System.Drawing.Point(9, 62);
			this.txtRoadNumber.MaxLength = 7;
			this.txtRoadNumber.Name = "txtRoadNumber";
			this.txtRoadNumber.Size = new System.Drawing.Size(88, 20);
			this.txtRoadNumber.TabIndex = 3;
			// 
			// lblRoadNumber
			// 
			this.lblRoadNumber.Location = new System.Drawing.Point(8, 48);
			this.lblRoadNumber.Name = "lblRoadNumber";
			this.lblRoadNumber.Size = new System.Drawing.Size(96, 14);
			this.lblRoadNumber.TabIndex = 170;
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
			this.cboCounty1.Location = new System.Drawing.Point(234, 22);
			this.cboCounty1.Name = "cboCounty1";
			this.cboCounty1.Size = new System.Drawing.Size(126, 21);
			this.cboCounty1.Sorted = true;
			this.cboCounty1.TabIndex = 2;
			// 
			// lblCounty1
			// 
			this.lblCounty1.Location = new System.Drawing.Point(237, 8);
			this.lblCounty1.Name = "lblCounty1";
			this.lblCounty1.Size = new System.Drawing.Size(64, 14);
			this.lblCounty1.TabIndex = 171;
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
			this.cboCounty2.Location = new System.Drawing.Point(234, 62);
			this.cboCounty2.Name = "cboCounty2";
			this.cboCounty2.Size = new System.Drawing.Size(126, 21);
			this.cboCounty2.Sorted = true;
			this.cboCounty2.TabIndex = 5;
			// 
			// lblCounty2
			// 
			this.lblCounty2.Location = new System.Drawing.Point(237, 48);
			this.lblCounty2.Name = "lblCounty2";
			this.lblCounty2.Size = new System.Drawing.Size(66, 14);
			this.lblCounty2.TabIndex = 172;
			this.lblCounty2.Text = "County 2";
			// 
			// txtFPI1
			// 
			this.txtFPI1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtFPI1.Location = new System.Drawing.Point(109, 22);
			this.txtFPI1.MaxLength = 14;
			this.txtFPI1.Name = "txtFPI1";
			this.txtFPI1.Size = new System.Drawing.Size(114, 20);
			this.txtFPI1.TabIndex = 1;
			this.txtFPI1.TextChanged += new System.EventHandler(this.txtFPI1_TextChanged);
			// 
			// txtFPI2
			// 
			this.txtFPI2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtFPI2.Location = new System.Drawing.Point(109, 62);
			this.txtFPI2.MaxLength = 14;
			this.txtFPI2.Name = "txtFPI2";
			this.txtFPI2.Size = new System.Drawing.Size(114, 20);
			this.txtFPI2.TabIndex = 4;
			this.txtFPI2.TextChanged += new System.EventHandler(this.txtFPI2_TextChanged);
			// 
			// lblFPI1
			// 
			this.lblFPI1.Location = new System.Drawing.Point(108, 8);
			this.lblFPI1.Name = "lblFPI1";
			this.lblFPI1.Size = new System.Drawing.Size(115, 14);
			this.lblFPI1.TabIndex = 173;
			this.lblFPI1.Text = "Financial Project ID 1";
			// 
			// lblFPI2
			// 
			this.lblFPI2.Location = new System.Drawing.Point(108, 48);
			this.lblFPI2.Name = "lblFPI2";
			this.lblFPI2.Size = new System.Drawing.Size(118, 14);
			this.lblFPI2.TabIndex = 174;
			this.lblFPI2.Text = "Financial Project ID 2";
			// 
			// txtSheetDescription1
			// 
			this.txtSheetDescription1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtSheetDescription1.Location = new System.Drawing.Point(9, 106);
			this.txtSheetDescription1.MaxLength = 60;
			this.txtSheetDescription1.Name = "txtSheetDescription1";
			this.txtSheetDescription1.Size = new System.Drawing.Size(350, 20);
			this.txtSheetDescription1.TabIndex = 6;
			// 
			// txtSheetDescription2
			// 
			this.txtSheetDescription2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtSheetDescription2.Location = new System.Drawing.Point(9, 126);
			this.txtSheetDescription2.MaxLength = 60;
			this.txtSheetDescription2.Name = "txtSheetDescription2";
			this.txtSheetDescription2.Size = new System.Drawing.Size(350, 20);
			this.txtSheetDescription2.TabIndex = 7;
			// 
			// lblSheetDescription
			// 
			this.lblSheetDescription.Location = new System.Drawing.Point(8, 92);
			this.lblSheetDescription.Name = "lblSheetDescription";
			this.lblSheetDescription.Size = new System.Drawing.Size(120, 14);
			this.lblSheetDescription.TabIndex = 175;
			this.lblSheetDescription.Text = "Sheet Description";
			// 
			// txtProjectDescription1
			// 
			this.txtProjectDescription1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtProjectDescription1.Location = new System.Drawing.Point(9, 168);
			this.txtProjectDescription1.MaxLength = 60;
			this.txtProjectDescription1.Name = "txtProjectDescription1";
			this.txtProjectDescription1.Size = new System.Drawing.Size(350, 20);
			this.txtProjectDescription1.TabIndex = 8;
			// 
			// lblProjectDescription
			// 
			this.lblProjectDescription.Location = new System.Drawing.Point(8, 154);
			this.lblProjectDescription.Name = "lblProjectDescription";
			this.lblProjectDescription.Size = new System.Drawing.Size(160, 14);
			this.lblProjectDescription.TabIndex = 176;
			this.lblProjectDescription.Text = "Project Description";
			// 
			// btnApply
			// 
			this.btnApply.Location = new System.Drawing.Point(384, 194);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(100, 24);
			this.btnApply.TabIndex = 16;
			this.btnApply.Text = "&Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(491, 194);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(100, 24);
			this.btnCancel.TabIndex = 17;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblEngineeringRecord
			// 
			this.lblEngineeringRecord.Location = new System.Drawing.Point(380, 136);
			this.lblEngineeringRecord.Name = "lblEngineeringRecord";
			this.lblEngineeringRecord.Size = new System.Drawing.Size(164, 14);
			this.lblEngineeringRecord.TabIndex = 181;
			this.lblEngineeringRecord.Text = "Add Engineering Record Cell";
			// 
			// cboEngineeringRecord
			// 
			this.cboEngineeringRecord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboEngineeringRecord.Location = new System.Drawing.Point(381, 150);
			this.cboEngineeringRecord.Name = "cboEngineeringRecord";
			this.cboEngineeringRecord.Size = new System.Drawing.Size(214, 21);
			this.cboEngineeringRecord.TabIndex = 15;
			// 
			// cboPrintStyle
			// 
			this.cboPrintStyle.ForeColor = System.Drawing.Color.Red;
			this.cboPrintStyle.Location = new System.Drawing.Point(381, 62);
			this.cboPrintStyle.Name = "cboPrintStyle";
			this.cboPrintStyle.Size = new System.Drawing.Size(214, 21);
			this.cboPrintStyle.TabIndex = 13;
			// 
			// lblPrintStyle
			// 
			this.lblPrintStyle.Location = new System.Drawing.Point(379, 48);
			this.lblPrintStyle.Name = "lblPrintStyle";
			this.lblPrintStyle.Size = new System.Drawing.Size(88, 14);
			this.lblPrintStyle.TabIndex = 183;
			this.lblPrintStyle.Text = "Print Style";
			// 
			// RenumberingEditSheet
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(603, 230);
			this.Controls.Add(this.cboPrintStyle);
			this.Controls.Add(this.lblPrintStyle);
			this.Controls.Add(this.lblEngineeringRecord);
			this.Controls.Add(this.cboEngineeringRecord);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.chkAllowPlot);
			this.Controls.Add(this.cboSheetRevision);
			this.Controls.Add(this.lblDigitalSignature);
			this.Controls.Add(this.cboDigitalSignature);
			this.Controls.Add(this.txtProjectDescription2);
			this.Controls.Add(this.txtSheetNumber);
			this.Controls.Add(this.txtRoadNumber);
			this.Controls.Add(this.txtFPI1);
			this.Controls.Add(this.txtFPI2);
			this.Controls.Add(this.txtSheetDescription1);
			this.Controls.Add(this.txtSheetDescription2);
			this.Controls.Add(this.txtProjectDescription1);
			this.Controls.Add(this.chkObsolete);
			this.Controls.Add(this.lblSheetNumber);
			this.Controls.Add(this.lblRoadNumber);
			this.Controls.Add(this.cboCounty1);
			this.Controls.Add(this.lblCounty1);
			this.Controls.Add(this.cboCounty2);
			this.Controls.Add(this.lblCounty2);
			this.Controls.Add(this.lblFPI1);
			this.Controls.Add(this.lblFPI2);
			this.Controls.Add(this.lblSheetDescription);
			this.Controls.Add(this.lblProjectDescription);
			this.Controls.Add(this.btnApply);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.lblSheetRevision);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RenumberingEditSheet";
			this.Text = "Renumbering - Edit Sheet";
			this.Load += new System.EventHandler(this.RenumberingEditSheet_Load);
			this.Closed += new System.EventHandler(this.RenumberingEditSheet_Closed);
			this.Activated += new System.EventHandler(this.RenumberingEditSheet_Activated);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		private void FormLoad()
		{
			int						row_index;

			try
			{
				DS = App.NavigatorDataSet;

				// Get the name of the navigatordatagrid...
				DG = App.MainForm.NavigatorView.dataGrid1;

				// If any step in this try throws, the remaining steps are skipped and loading
				// carries on. The column helpers then return their defaults ("" or false).
				DV = (DataView)DG.DataSource;

				// Examine navigator datagrid to find selected index...
				for (row_index = 0; row_index < DV.Count; row_index++)
				{
					// When several rows are selected, SelectedIndex ends at the last of them, so
					// the form shows that row's values. With no selection it stays 0.
					if (DG.IsSelected(row_index) == true)
					{
						DV[row_index].Row["Selected"] = true;
						SelectedIndex = row_index;
					}
					else
					{
						DV[row_index].Row["Selected"] = false;
					}
				}
			}		
			catch
			{
			}

			// The lists are filled before DoLayout so that the combo boxes already hold their
			// items when their Text is set from the row.
			ApplicationSettings settings = App.Settings;
			settings.CreateDigitalSignaturesList(this.cboDigitalSignature.Items);
			settings.CreateEngineeringRecordList(this.cboEngineeringRecord.Items);
			App.SheetInfo.PrintOrganizer_CreateAvailablePrintStylesList(this.cboPrintStyle.Items);
			           
			BRIVABEX.SheetInfo.Views.Labels lbls = new Views.Labels(App);
			this.lblSheetNumber.Text = lbls.GetLabelText("SheetNumber", "Sheet Number");  
			this.lblRoadNumber.Text = lbls.GetLabelText("RoadNumber", "Road Number"); 
			// The same configured label text serves both fields, with " 1" or " 2" appended.
			this.lblFPI1.Text = lbls.GetLabelText("FPI", "Financial Project ID") + " 1";
			this.lblFPI2.Text = lbls.GetLabelText("FPI", "Financial Project ID") + " 2";
			this.lblCounty1.Text = lbls.GetLabelText("County", "County") + " 1";
			this.lblCounty2.Text = lbls.GetLabelText("County", "County") + " 2";
			this.lblSheetDescription.Text = lbls.GetLabelText("SheetDescription", "Sheet Description");
			this.lblProjectDescription.Text = lbls.GetLabelText("ProjectDescription", "Project Description");

			DoLayout();
		}

		private void DoLayout()
		{
			// Setting the FPI boxes' Text here raises their TextChanged handlers, so stored FPI
			// values appear reformatted by Format_FPI.
			this.txtSheetNumber.Text = GetSelectedIndexColumnAsString("SheetNumber");
			this.txtRoadNumber.Text = GetSelectedIndexColumnAsString("StateRoadNumber");
			this.txtFPI1.Text = GetSelectedIndexColumnAsString("FPI1");
			this.txtFPI2.Text = GetSelectedIndexColumnAsString("FPI2");
			this.cboCounty1.Text = GetSelectedIndexColumnAsString("County1");
			this.cboCounty2.Text = GetSelectedIndexColumnAsString("County2");
			this.txtSheetDescription1.Text = GetSelectedIndexColumnAsString("SheetDescription1");
			this.txtSheetDescription2.Text = GetSelectedIndexColumnAsString("SheetDescription2");			
			this.txtProjectDescription1.Text = GetSelectedIndexColumnAsString("ProjectDescription1");
			this.txtProjectDescription2.Text = GetSelectedIndexColumnAsString("ProjectDescription2");
			this.cboPrintStyle.Text = GetSelectedIndexColumnAsString("PrintStyle");
			this.cboDigitalSignature.Text = GetSelectedIndexColumnAsString("DigitalSignature");
			this.cboEngineeringRecord.Text = GetSelectedIndexColumnAsString("EngineeringRecord");
			this.cboSheetRevision.Text = GetSelectedIndexColumnAsString("SheetRevision");

			if (GetSelectedIndexColumnAsBool("Plot") == true)
				this.chkAllowPlot.CheckState = CheckState.Checked;
			else
				this.chkAllowPlot.CheckState = CheckState.Unchecked;

			if (GetSelectedIndexColumnAsBool("Obsolete") == true)
				this.chkObsolete.CheckState = CheckState.Checked;
			else
				this.chkObsolete.CheckState = CheckState.Unchecked;
		}
		
		/// <summary>
		/// Returns "" when the column is missing or the lookup fails. A DBNull value also becomes
		/// "" through ToString.
		/// </summary>
		private string GetSelectedIndexColumnAsString(string col_name)
		{
			string					col_tag = "";

			try
			{
				col_tag = DV[SelectedIndex].Row[col_name].ToString();
			}
			catch
			{
			}

			return col_tag;
		}

		/// <summary>
		/// A DBNull or non-bool value makes the cast throw, so the result is false.
		/// </summary>
		private bool GetSelectedIndexColumnAsBool(string col_name)
		{
			bool					col_tag = false;

			try
			{
				col_tag = (bool) DV[SelectedIndex].Row[col_name];
			}
			catch
			{
			}

			return col_tag;
		}

		private void ApplyChanges()
		{
			int						row_index;
			int						row_count;
			int						iSheetNumber;
			int						iSeq;
			string					sheetnumber_primary;
			string					sheetnumber_secondary;
			string					sheetnumber_tertiary;
			string					sheetcomponent;
			string					sheetnumber;
			string					original_sheetnumber;
			string					sheetnumber_prefix;
			string					original_sheetnumber_prefix;
			string					filename;
			string					sheet_component;
			string					sort_sequence = null;
			bool					bSheetComponentOverride;
			bool					component_changed;


			try
			{
				sheetnumber = this.txtSheetNumber.Text.Trim();				

				sheetnumber_primary = "";
				sheetnumber_secondary = "";
				sheetnumber_tertiary = "";
				// The sort is cleared so that view order follows table order while rows are
				// edited. It is put back after the loop, or in the catch if anything throws.
				sort_sequence = DV.Sort;
				DV.Sort = "";
				component_changed = false;

				for (row_index = 0; row_index < DV.Count; row_index++)
				{
					// Mark is cleared on every row so that the second pass recomputes only the
					// rows flagged in this call.
					DV[row_index].Row["Mark"] = false;

					if ((bool) DV[row_index].Row["Selected"] == true)
					{	
						// Attributes **************************************
						DV[row_index].Row["StateRoadNumber"] = this.txtRoadNumber.Text; 
						DV[row_index].Row["FPI1"] = this.txtFPI1.Text;
						DV[row_index].Row["FPI2"] = this.txtFPI2.Text;
						DV[row_index].Row["County1"] = this.cboCounty1.Text;
						DV[row_index].Row["County2"] = this.cboCounty2.Text;
						DV[row_index].Row["SheetDescription1"] = this.txtSheetDescription1.Text;
						DV[row_index].Row["SheetDescription2"] = this.txtSheetDescription2.Text;
						DV[row_index].Row["ProjectDescription1"] = this.txtProjectDescription1.Text;
						DV[row_index].Row["ProjectDescription2"] = this.txtProjectDescription2.Text; 
						DV[row_index].Row["PrintStyle"] = this.cboPrintStyle.Text;
						DV[row_index].Row["DigitalSignature"] = this.cboDigitalSignature.Text;
						DV[row_index].Row["EngineeringRecord"] = this.cboEngineeringRecord.Text;
						DV[row_index].Row["SheetRevision"] = this.cboSheetRevision.Text;

						if (this.chkAllowPlot.CheckState == CheckState.Checked)
							DV[row_index].Row["Plot"] = true;
						else 
							DV[row_index].Row["Plot"] = false;

						if (this.chkObsolete.CheckState == CheckState.Checked)
							DV[row_index].Row["Obsolete"] = true;
						else 
							DV[row_index].Row["Obsolete"] = false;
						// Attributes **************************************
 
						sheet_component = DV[row_index].Row["SheetComponent"].ToString();
						original_sheetnumber = DV[row_index].Row["SheetNumber"].ToString();
						original_sheetnumber_prefix = App.SheetInfo.GetSheetNumberPrefix(original_sheetnumber);

						// An empty sheet-number field stores "" in every selected row, because the
						// assignment below runs either way.
						if (sheetnumber.Length > 0)
						{
							// Sheet Number split & edit ***********************

							sheetnumber_secondary = "";
							sheetnumber_tertiary = "";

							// sheetnumber is overwritten with its normalized form, so each later
							// selected row re-splits the already normalized value. Example:
							// segments "A", "007", "B" give "A-" + "7" + "B" = "A-7B"; int.Parse
							// drops the leading zeros.
							App.SheetInfo.GetSheetNumberSegments(sheetnumber, out sheetnumber_primary, out sheetnumber_secondary, out sheetnumber_tertiary);
						
							if (sheetnumber_primary.Length > 0)
								sheetnumber_primary = sheetnumber_primary + "-";

							iSheetNumber = 0;

							// An empty middle segment yields 0, so segments "A", "", "" give
							// "A-0". A middle segment that is not an integer makes int.Parse
							// throw; the catch then restores the sort, shows the error, and the
							// form stays open.
							if (sheetnumber_secondary.Length > 0)
								iSheetNumber = int.Parse(sheetnumber_secondary);

							sheetnumber = sheetnumber_primary + iSheetNumber.ToString() + sheetnumber_tertiary;
						
							// Sheet Number split & edit ***********************
						}

						DV[row_index].Row["SheetNumber"] = sheetnumber;
						DV[row_index].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sheetnumber);

						// Rows whose component is overridden keep their SheetComponent unchanged.
						bSheetComponentOverride = (bool) DV[row_index].Row["SheetComponentOverride"];

						if (bSheetComponentOverride == false)
						{
							sheetnumber_prefix = App.SheetInfo.GetSheetNumberPrefix(sheetnumber);

							// The stored filename is turned into a backslash path with a leading
							// separator and prefixed with the project root folder before the
							// lookup.
							filename = DV[row_index].Row["Filename"].ToString();
							filename = filename.Replace("/", @"\");
						
							if (filename[0] != '\\')
								filename = @"\" + filename;

							filename = App.MainForm.NavigatorRootProjectFolder + filename;

							iSeq = 0;
							sheetcomponent = "";
							App.SheetInfo.GetSheetComponentInfo(sheetnumber, filename, out iSeq, out sheetcomponent);

							// Only marks the row; the values are written in a second pass once the
							// sort is restored. A differing component is ignored when both old and
							// new numbers are non-empty and share a prefix. Example: "A-3"
							// renumbered to "A-5" with an unchanged prefix is not marked.
							if (sheetcomponent != sheet_component && !((sheetnumber.Length > 0 &&
								original_sheetnumber.Length > 0 &&
								sheetnumber_prefix == original_sheetnumber_prefix)))
							{
								DV[row_index].Row["Mark"] = true;
								component_changed = true;
							}
						}
					}
				} // end for

				DV.Sort = sort_sequence;

				// Re-select all previously selected rows...
				for (row_index = 0; row_index < DV.Count; row_index++)
				{
					if ((bool) DV[row_index].Row["Selected"] == true)
						DG.Select(row_index);
					else
						DG.UnSelect(row_index);

					DV[row_index].Row["Selected"] = false;
				}

				if (component_changed == true)
				{
					row_index = 0;

					// The index advances only when the view's row count is unchanged by the
					// writes. If writing a row changes DV.Count, the same index is examined again
					// and now holds a different row.
					while (row_index < DV.Count)
					{
						row_count = DV.Count;

						if ((bool) DV[row_index].Row["Mark"] == true)
						{
							sheetnumber = DV[row_index].Row["SheetNumber"].ToString();
							filename = DV[row_index].Row["Filename"].ToString();
							filename = filename.Replace("/", @"\");

							if (filename[0] != '\\')
								filename = @"\" + filename;

							filename = App.MainForm.NavigatorRootProjectFolder + filename;
							sheetcomponent = "";
							iSeq = 0;

							// The same lookup as the first pass, but repeated under the restored
							// sort with the stored number and filename of each marked row.
							App.SheetInfo.GetSheetComponentInfo(sheetnumber, filename, out iSeq, out sheetcomponent);

							DV[row_index].Row["SheetComponentSequence"] = iSeq.ToString();
							DV[row_index].Row["SheetComponent"] = sheetcomponent;
						}

						if (row_count == DV.Count)
							row_index++;
					}

					// The navigator is redrawn only when at least one component was recomputed.
					App.MainForm.NavigatorView.DoLayout();
				}
			}
			catch (Exception ex)
			{
				if (sort_sequence != null)
					DV.Sort = sort_sequence;
				App.ShowExceptionBox(ex);
				return;
			}

			// Reached only on success; after an exception the method returns early and the dialog
			// stays open.
			this.Close();
		}

		private void RenumberingEditSheet_Load(object sender, System.EventArgs e)
		{
			FormLoad();
		}

		private void RenumberingEditSheet_Activated(object sender, System.EventArgs e)
		{
			// Notifies the application whenever this dialog gains focus.
			App.ChildFormActivated();
		}

		private void RenumberingEditSheet_Closed(object sender, System.EventArgs e)
		{
			// Notifies the application once the dialog has closed.
			App.ChildFormClosed();
		}

		private void txtFPI1_TextChanged(object sender, System.EventArgs e)
		{
			int				pos;

			// The caret position is saved and passed by ref, so Format_FPI can move it to match
			// the rewritten text. It is then restored so typing continues in place.
			pos = this.txtFPI1.SelectionStart;

			this.txtFPI1.Text = App.MainForm.Format_FPI(this.txtFPI1.Text, ref pos);

			this.txtFPI1.SelectionStart = pos;
		}

		private void txtFPI2_TextChanged(object sender, System.EventArgs e)
		{
			int				pos;

			pos = this.txtFPI2.SelectionStart;

			// Same formatting as for txtFPI1, applied to the second ID box.
			this.txtFPI2.Text = App.MainForm.Format_FPI(this.txtFPI2.Text, ref pos);

			this.txtFPI2.SelectionStart = pos;
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
			ApplyChanges();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Closes without writing anything, so the navigator rows keep the "Selected" flags
			// that FormLoad set.
			this.Close();
		}
	}

}
