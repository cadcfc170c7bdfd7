/*
 * A dialog that edits the sheet rows currently selected in the navigator grid and writes the
 * entered values into every one of them. On load it copies the grid's selection into each view
 * row's "Selected" column, fills the signature and engineering record lists from App.Settings, and
 * shows one selected row's values. Apply copies the fields into each selected row and normalises
 * the sheet number. It then recalculates the sheet component for rows it flagged in the "Mark"
 * column and refreshes the navigator view. FormLoad must run before ApplyChanges, because it sets
 * DG and DV and the "Selected" flags that Apply reads.
 */
using System;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
	internal class RenumberingEditSheet : Form
    {
        #region declares
        //***************************************************************************
		// Declarations
		//***************************************************************************
		private Application App;
        private System.Data.DataSet DS;
        /// <summary>
        /// Navigator grid whose selection decides which rows are edited; set in FormLoad and
        /// reselected by ApplyChanges.
        /// </summary>
        private System.Windows.Forms.DataGrid DG;
        /// <summary>
        /// The grid's DataSource as a DataView. Every row index in this form is a position in this
        /// view, so indexes shift whenever its Sort changes.
        /// </summary>
        private System.Data.DataView DV;
        /// <summary>
        /// Position in DV of the last selected row found by FormLoad; DoLayout takes the form's
        /// starting values from it. If no row is selected it keeps its default of 0, so the first
        /// row is shown.
        /// </summary>
        private int SelectedIndex;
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
        /// <summary>
        /// Sorted list whose first item is an empty string, so a row can be saved with no county.
        /// </summary>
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
		private System.ComponentModel.Container components = null;
		#endregion
		//***************************************************************************
		// Methods
		//***************************************************************************
		internal RenumberingEditSheet( Application app )
		{
			// App supplies the navigator data set and grid, the settings lists, the sheet number
			// helpers and the child-form activate and close notices.
			App = app;
			//
			// Required for Designer support
			//
			InitializeComponent();
		}
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null ) components.Dispose();
			base.Dispose( disposing );
		}
		/// <summary>
		/// Upper-case casing and MaxLength cap the text boxes at 8 characters for the sheet number,
		/// 7 for the road, 14 for each FPI and 60 for each description line. The FPI boxes, the two
		/// buttons and the form's Load, Activated and Closed events are wired to handlers here.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RenumberingEditSheet));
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
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Location = new System.Drawing.Point(369, 3);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(3, 263);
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
            this.chkAllowPlot.Location = new System.Drawing.Point(385, 67);
            this.chkAllowPlot.Name = "chkAllowPlot";
            this.chkAllowPlot.Size = new System.Drawing.Size(74, 18);
            this.chkAllowPlot.TabIndex = 165;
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
            this.cboSheetRevision.Location = new System.Drawing.Point(381, 23);
            this.cboSheetRevision.Name = "cboSheetRevision";
            this.cboSheetRevision.Size = new System.Drawing.Size(52, 21);
            this.cboSheetRevision.TabIndex = 164;
            // 
            // lblDigitalSignature
            // 
            this.lblDigitalSignature.Location = new System.Drawing.Point(8, 227);
            this.lblDigitalSignature.Name = "lblDigitalSignature";
            this.lblDigitalSignature.Size = new System.Drawing.Size(122, 14);
            this.lblDigitalSignature.TabIndex = 177;
            this.lblDigitalSignature.Text = "Digital Signature Note";
            // 
            // cboDigitalSignature
            // 
            this.cboDigitalSignature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDigitalSignature.Location = new System.Drawing.Point(9, 243);
            this.cboDigitalSignature.Name = "cboDigitalSignature";
            this.cboDigitalSignature.Size = new System.Drawing.Size(171, 21);
            this.cboDigitalSignature.TabIndex = 163;
            // 
            // txtProjectDescription2
            // 
            this.txtProjectDescription2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtProjectDescription2.Location = new System.Drawing.Point(9, 198);
            this.txtProjectDescription2.MaxLength = 60;
            this.txtProjectDescription2.Name = "txtProjectDescription2";
            this.txtProjectDescription2.Size = new System.Drawing.Size(350, 20);
            this.txtProjectDescription2.TabIndex = 162;
            this.txtProjectDescription2.Text = "";
            // 
            // chkObsolete
            // 
            this.chkObsolete.Location = new System.Drawing.Point(385, 95);
            this.chkObsolete.Name = "chkObsolete";
            this.chkObsolete.Size = new System.Drawing.Size(78, 21);
            this.chkObsolete.TabIndex = 166;
            this.chkObsolete.Text = "Obsolete";
            // 
            // txtSheetNumber
            // 
            this.txtSheetNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetNumber.Location = new System.Drawing.Point(9, 23);
            this.txtSheetNumber.MaxLength = 8;
            this.txtSheetNumber.Name = "txtSheetNumber";
            this.txtSheetNumber.Size = new System.Drawing.Size(88, 20);
            this.txtSheetNumber.TabIndex = 153;
            this.txtSheetNumber.Text = "";
            // 
            // lblSheetNumber
            // 
            this.lblSheetNumber.Location = new System.Drawing.Point(8, 8);
            this.lblSheetNumber.Name = "lblSheetNumber";
            this.lblSheetNumber.Size = new System.Drawing.Size(92, 14);
            this.lblSheetNumber.TabIndex = 169;
            this.lblSheetNumber.Text = "Sheet Number";
            // 
            // txtRoadNumber
            // 
            this.txtRoadNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtRoadNumber.Location = new System.Drawing.Point(9, 67);
            this.txtRoadNumber.MaxLength = 7;
            this.txtRoadNumber.Name = "txtRoadNumber";
            this.txtRoadNumber.Size = new System.Drawing.Size(88, 20);
            this.txtRoadNumber.TabIndex = 156;
            this.txtRoadNumber.Text = "";
            // 
            // lblRoadNumber
            // 
            this.lblRoadNumber.Location = new System.Drawing.Point(8, 51);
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
            this.cboCounty1.Location = new System.Drawing.Point(234, 23);
            this.cboCounty1.Name = "cboCounty1";
            this.cboCounty1.Size = new System.Drawing.Size(126, 21);
            this.cboCounty1.Sorted = true;
            this.cboCounty1.TabIndex = 155;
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
            this.cboCounty2.Location = new System.Drawing.Point(234, 67);
            this.cboCounty2.Name = "cboCounty2";
            this.cboCounty2.Size = new System.Drawing.Size(126, 21);
            this.cboCounty2.Sorted = true;
            this.cboCounty2.TabIndex = 158;
            // 
            // lblCounty2
            // 
            this.lblCounty2.Location = new System.Drawing.Point(237, 51);
            this.lblCounty2.Name = "lblCounty2";
            this.lblCounty2.Size = new System.Drawing.Size(66, 14);
            this.lblCounty2.TabIndex = 172;
            this.lblCounty2.Text = "County 2";
            // 
            // txtFPI1
            // 
            this.txtFPI1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtFPI1.Location = new System.Drawing.Point(109, 23);
            this.txtFPI1.MaxLength = 14;
            this.txtFPI1.Name = "txtFPI1";
            this.txtFPI1.Size = new System.Drawing.Size(114, 20);
            this.txtFPI1.TabIndex = 154;
            this.txtFPI1.Text = "";
            this.txtFPI1.TextChanged += new System.EventHandler(this.txtFPI1_TextChanged);
            // 
            // txtFPI2
            // 
            this.txtFPI2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtFPI2.Location = new System.Drawing.Point(109, 67);
            this.txtFPI2.MaxLength = 14;
            this.txtFPI2.Name = "txtFPI2";
            this.txtFPI2.Size = new System.Drawing.Size(114, 20);
            this.txtFPI2.TabIndex = 157;
            this.txtFPI2.Text = "";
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
            this.lblFPI2.Location = new System.Drawing.Point(108, 51);
            this.lblFPI2.Name = "lblFPI2";
            this.lblFPI2.Size = new System.Drawing.Size(118, 14);
            this.lblFPI2.TabIndex = 174;
            this.lblFPI2.Text = "Financial Project ID 2";
            // 
            // txtSheetDescription1
            // 
            this.txtSheetDescription1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetDescription1.Location = new System.Drawing.Point(9, 111);
            this.txtSheetDescription1.MaxLength = 60;
            this.txtSheetDescription1.Name = "txtSheetDescription1";
            this.txtSheetDescription1.Size = new System.Drawing.Size(350, 20);
            this.txtSheetDescription1.TabIndex = 159;
            this.txtSheetDescription1.Text = "";
            // 
            // txtSheetDescription2
            // 
            this.txtSheetDescription2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetDescription2.Location = new System.Drawing.Point(9, 131);
            this.txtSheetDescription2.MaxLength = 60;
            this.txtSheetDescription2.Name = "txtSheetDescription2";
            this.txtSheetDescription2.Size = new System.Drawing.Size(350, 20);
            this.txtSheetDescription2.TabIndex = 160;
            this.txtSheetDescription2.Text = "";
            // 
            // lblSheetDescription
            // 
            this.lblSheetDescription.Location = new System.Drawing.Point(8, 95);
            this.lblSheetDescription.Name = "lblSheetDescription";
            this.lblSheetDescription.Size = new System.Drawing.Size(120, 14);
            this.lblSheetDescription.TabIndex = 175;
            this.lblSheetDescription.Text = "Sheet Description";
            // 
            // txtProjectDescription1
            // 
            this.txtProjectDescription1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtProjectDescription1.Location = new System.Drawing.Point(9, 178);
            this.txtProjectDescription1.MaxLength = 60;
            this.txtProjectDescription1.Name = "txtProjectDescription1";
            this.txtProjectDescription1.Size = new System.Drawing.Size(350, 20);
            this.txtProjectDescription1.TabIndex = 161;
            this.txtProjectDescription1.Text = "";
            // 
            // lblProjectDescription
            // 
            this.lblProjectDescription.Location = new System.Drawing.Point(8, 162);
            this.lblProjectDescription.Name = "lblProjectDescription";
            this.lblProjectDescription.Size = new System.Drawing.Size(160, 14);
            this.lblProjectDescription.TabIndex = 176;
            this.lblProjectDescription.Text = "Project Description";
            // 
            // btnApply
            // 
            this.btnApply.Location = new System.Drawing.Point(385, 207);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(100, 24);
            this.btnApply.TabIndex = 167;
            this.btnApply.Text = "&Apply";
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(385, 239);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(100, 24);
            this.btnCancel.TabIndex = 168;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblEngineeringRecord
            // 
            this.lblEngineeringRecord.Location = new System.Drawing.Point(188, 227);
            this.lblEngineeringRecord.Name = "lblEngineeringRecord";
            this.lblEngineeringRecord.Size = new System.Drawing.Size(164, 14);
            this.lblEngineeringRecord.TabIndex = 181;
            this.lblEngineeringRecord.Text = "Add Engineering Record Cell";
            // 
            // cboEngineeringRecord
            // 
            this.cboEngineeringRecord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEngineeringRecord.Location = new System.Drawing.Point(189, 243);
            this.cboEngineeringRecord.Name = "cboEngineeringRecord";
            this.cboEngineeringRecord.Size = new System.Drawing.Size(171, 21);
            this.cboEngineeringRecord.TabIndex = 180;
            // 
            // RenumberingEditSheet
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(492, 274);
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

        }
        private void FormLoad()
        {
            // Exceptions in this block are swallowed, so the list filling and DoLayout below still
            // run when the grid could not be read.
            try
            {
                DS = App.NavigatorDataSet;
                DG = App.MainForm.NavigatorView.dataGrid1;
                DV = (System.Data.DataView)(DG.DataSource);

                // DG.IsSelected takes a grid row index, which matches the view position because
                // the grid is bound to DV.
                for (int i = 0; i < DV.Count; i++)
                {
                    if (DG.IsSelected(i))
                    {
                        // The flag is stored on the underlying row, not by position. ApplyChanges
                        // changes the view's sort, and the flag lets it still find the selected
                        // rows afterwards.
                        DV[i].Row["Selected"] = true;
                        SelectedIndex = i;
                    }
                    else
                    {
                        // Clears flags left over from an earlier run so that only the current
                        // selection is edited.
                        DV[i].Row["Selected"] = false;
                    }
                }
            }
            catch
            {
            }

            // The lists are filled before DoLayout sets the combo boxes' Text, so the stored
            // values can match list items.
            App.Settings.CreateDigitalSignaturesList(cboDigitalSignature.Items);
            App.Settings.CreateEngineeringRecordList(cboEngineeringRecord.Items);

            DoLayout();
        }
        /// <summary>
        /// Copies one row's columns into the controls. Each column is cast directly to string or
        /// bool, so a DBNull value would throw InvalidCastException here.
        /// </summary>
        private void DoLayout()
        {
            txtSheetNumber.Text = (string)DV[SelectedIndex].Row["SheetNumber"];
            txtRoadNumber.Text = (string)DV[SelectedIndex].Row["StateRoadNumber"];

            txtFPI1.Text = (string)DV[SelectedIndex].Row["FPI1"];
            txtFPI2.Text = (string)DV[SelectedIndex].Row["FPI2"];
            cboCounty1.Text = (string)DV[SelectedIndex].Row["County1"];
            cboCounty2.Text = (string)DV[SelectedIndex].Row["County2"];

            txtSheetDescription1.Text = (string)DV[SelectedIndex].Row["SheetDescription1"];
            txtSheetDescription2.Text = (string)DV[SelectedIndex].Row["SheetDescription2"];
            txtProjectDescription1.Text = (string)DV[SelectedIndex].Row["ProjectDescription1"];
            txtProjectDescription2.Text = (string)DV[SelectedIndex].Row["ProjectDescription2"];
            cboDigitalSignature.Text = (string)DV[SelectedIndex].Row["DigitalSignature"];
            cboEngineeringRecord.Text = (string)DV[SelectedIndex].Row["EngineeringRecord"];
            cboSheetRevision.Text = (string)DV[SelectedIndex].Row["SheetRevision"];

            if ((bool)DV[SelectedIndex].Row["Plot"])
            {
                chkAllowPlot.CheckState = CheckState.Checked;
            }
            else
            {
                chkAllowPlot.CheckState = CheckState.Unchecked;
            }

            if ((bool)DV[SelectedIndex].Row["Obsolete"])
            {
                chkObsolete.CheckState = CheckState.Checked;
            }
            else
            {
                chkObsolete.CheckState = CheckState.Unchecked;
            }
        }
        /// <summary>
        /// Runs in two passes over DV. The first pass writes the form's values to every selected
        /// row and flags rows whose sheet component needs recalculating. The second pass
        /// recalculates only the flagged rows. The form closes only if no exception occurs.
        /// </summary>
        private void ApplyChanges()
        {
            //The user has made manual changes.
            //We do not have a general facility, as we do
            //in the NavigatorGridView, for allowing the user to edit
            //any and all information in our database. Just a few controls here and there.
            //So: All we're supposed to do here is make the changes, and recalc the
            //Sheet Component.

            string sortSave = null;
            try
            {
                // This variable is overwritten with the normalised number inside the loop, so each
                // later selected row is normalised from the already normalised text.
                string strSheetNumberNew = txtSheetNumber.Text.Trim();
                string strSheetNumberOriginal;
                string strSheetNumberCurrent = "";
                string strSheetNumberPrefix;
                string strScrap1 = "";
                string strScrap2 = "";

                string strFilename;
                string strSheetComponent;
                int intSheetComponentSequence;

                bool blnAnyMismatches = false;
                int i;
                int q = 0;

                //Save the current sort
                sortSave = DV.Sort;
                // With no sort the view follows table order, so writing to columns in the loop
                // cannot move rows to other positions while i walks them.
                DV.Sort = "";
                //--------------------------------------------------------------
                // Step 1 - First do everything except recalculate the sheet
                //			component.
                //--------------------------------------------------------------
                for (i = 0; i <= DV.Count - 1; i++)
                {
                    // Mark is reset on every row, so step 2 recalculates only the mismatches found
                    // in this run.
                    DV[i].Row["Mark"] = false;
                    if ((bool)DV[i].Row["Selected"])
                    {
                        DV[i].Row["StateRoadNumber"] = txtRoadNumber.Text;
                        DV[i].Row["FPI1"] = txtFPI1.Text;
                        DV[i].Row["FPI2"] = txtFPI2.Text;
                        DV[i].Row["County1"] = cboCounty1.Text;
                        DV[i].Row["County2"] = cboCounty2.Text;
                        DV[i].Row["SheetDescription1"] = txtSheetDescription1.Text;
                        DV[i].Row["SheetDescription2"] = txtSheetDescription2.Text;
                        DV[i].Row["ProjectDescription1"] = txtProjectDescription1.Text;
                        DV[i].Row["ProjectDescription2"] = txtProjectDescription2.Text;
                        DV[i].Row["DigitalSignature"] = cboDigitalSignature.Text;
                        DV[i].Row["EngineeringRecord"] = cboEngineeringRecord.Text;
                        DV[i].Row["SheetRevision"] = cboSheetRevision.Text;

                        if (chkAllowPlot.CheckState == CheckState.Checked)
                        {
                            DV[i].Row["Plot"] = true;
                        }
                        else
                        {
                            DV[i].Row["Plot"] = false;
                        }

                        if (chkObsolete.CheckState == CheckState.Checked)
                        {
                            DV[i].Row["Obsolete"] = true;
                        }
                        else
                        {
                            DV[i].Row["Obsolete"] = false;
                        }

                        //We need to save the current values, so that
                        //we have something to compare with when we're done.
                        strSheetComponent = DV[i].Row["SheetComponent"].ToString();
                        // The original number and its prefix are captured before the row is
                        // overwritten, for the mismatch test below.
                        strSheetNumberOriginal = DV[i].Row["SheetNumber"].ToString();
                        strSheetNumberPrefix = App.SheetInfo.GetSheetNumberPrefix(strSheetNumberOriginal);

                        // An empty sheet number skips normalisation and is written as it stands.
                        if (strSheetNumberNew.Length > 0)
                        {
                            strScrap1 = "";
                            strScrap2 = "";
                            // The middle segment is parsed as an integer, which drops leading
                            // zeros. Segments "A", "007", "B" give "A-7B", and "", "12", "" give
                            // "12". An empty middle segment leaves q at 0, so "A", "", "B" give
                            // "A-0B". Non-digits or overflow make int.Parse throw, which the catch
                            // below reports.
                            App.SheetInfo.GetSheetNumberSegments(strSheetNumberNew, out strSheetNumberCurrent, out strScrap1, out strScrap2);
                            if (strSheetNumberCurrent.Length > 0)
                            {
                                strSheetNumberCurrent += "-";
                            }

                            q = 0;

                            if (strScrap1.Length > 0)
                            {
                                q = int.Parse(strScrap1);
                            }

                            strSheetNumberNew = strSheetNumberCurrent + q.ToString() + strScrap2;
                        }

                        DV[i].Row["SheetNumber"] = strSheetNumberNew;
                        // The display column is rebuilt from the normalised number so the grid
                        // shows the new value.
                        DV[i].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(strSheetNumberNew);
                        //-----------------------------------------
                        // Recalc Sheet Component
                        //-----------------------------------------
                        bool blnSheetComponentOverride = (bool)DV[i].Row["SheetComponentOverride"];
                        // Rows with the override set keep their stored component and are never
                        // marked.
                        if (!blnSheetComponentOverride)
                        {
                            strSheetNumberCurrent = App.SheetInfo.GetSheetNumberPrefix(strSheetNumberNew);
                            strFilename = DV[i].Row["Filename"].ToString();
                            // Example: "plans/x.dgn" becomes "\plans\x.dgn" and is then prefixed
                            // with the project root folder. An empty Filename makes strFilename[0]
                            // throw, and the catch handles it.
                            strFilename = strFilename.Replace("/", @"\");
                            if (strFilename[0] != '\\') strFilename = @"\" + strFilename;
                            strFilename = App.MainForm.NavigatorRootProjectFolder + strFilename;

                            string strSheetComponentNew = "";
                            intSheetComponentSequence = 0;
                            App.SheetInfo.GetSheetComponentInfo(strSheetNumberNew, strFilename, out intSheetComponentSequence, out strSheetComponentNew);
                            // The new component is only compared here, not stored. A row is marked
                            // only if the component differs and either number is empty or the
                            // prefix changed. With prefix "A" becoming "B" the row is marked, but
                            // with the same prefix a differing component is left as it was.
                            if (strSheetComponent != strSheetComponentNew)
                            {
                                if (strSheetNumberNew.Length <= 0 || strSheetNumberOriginal.Length <= 0 || strSheetNumberCurrent != strSheetNumberPrefix)
                                {
                                    DV[i].Row["Mark"] = true;
                                    blnAnyMismatches = true;
                                }
                            }
                        }
                    }
                } //Next DV(i)
                //Restore sort
                DV.Sort = sortSave;

                //--------------------------------------------------
                // Tell the DataGrid which rows are selected
                //--------------------------------------------------
                // Note: Do the DG work after restoring the last sort.

                for (i = 0; i <= DV.Count - 1; i++)
                {
                    // The view is back in the user's sort, so positions differ from step 1. The
                    // row flags carry the selection to the new positions.
                    if ((bool)DV[i].Row["Selected"])
                    {
                        DG.Select(i);
                    }
                    else
                    {                        
                        DG.UnSelect(i);
                    }
                    // Cleared so the flag does not carry over to the next time the dialog opens.
                    DV[i].Row["Selected"] = false;
                }
                //------------------------------------------------------------
                // Step 2, recalc Sheet Component for those that need to be.
                //------------------------------------------------------------
                if (blnAnyMismatches)
                {
                    // i advances only at the bottom, and only when the view's count is unchanged.
                    // If a write changes the count, the next row now sits at position i and is
                    // handled on the next pass.
                    for (i = 0; i <= DV.Count - 1; )
                    {
                        //Get the current count...
                        q = DV.Count;
                        if ((bool)DV[i].Row["Mark"])
                        {
                            //Yep, it needs to be recalculated.
                            strSheetNumberCurrent = DV[i].Row["SheetNumber"].ToString();
                            // Same path building as in step 1, for the row's new sheet number.
                            strFilename = DV[i].Row["Filename"].ToString();
                            strFilename = strFilename.Replace("/", @"\");
                            if (strFilename[0] != '\\') strFilename = @"\" + strFilename;
                            strFilename = App.MainForm.NavigatorRootProjectFolder + strFilename;
                            strSheetComponent = "";
                            intSheetComponentSequence = 0;
                            App.SheetInfo.GetSheetComponentInfo(strSheetNumberCurrent, strFilename, out intSheetComponentSequence, out strSheetComponent);

                            //You have the i value by definition, because we are
                            //just working on this record right now.
                            DV[i].Row["SheetComponentSequence"] = intSheetComponentSequence.ToString();
                            // Both the sequence, stored as text, and the component are written
                            // only for marked rows.
                            DV[i].Row["SheetComponent"] = strSheetComponent;
                        }

                        //If the count changed in the row we just worked with,
                        //don't increment i in the top loop.
                        if (q == DV.Count)
                        {
                            i += 1;
                        }
                    } //next i
                    // The navigator grid is laid out again only when at least one component was
                    // recalculated.
                    App.MainForm.NavigatorView.DoLayout();
                } //end if any mismatches.
			}
            catch (Exception e)
            {
                // sortSave is still null if the failure happened before the sort was read, and
                // then there is nothing to restore.
                if (sortSave != null) DV.Sort = sortSave;
                App.ShowExceptionBox(e);
                // Returning keeps the dialog open, and rows already changed before the error keep
                // their new values.
                return;
            }

            // Reached only after both passes succeed.
            this.Close();

        } //ApplyChanges
        private void RenumberingEditSheet_Load(object sender, EventArgs e)
        {
            FormLoad();
        }
        private void RenumberingEditSheet_Activated(object sender, EventArgs e)
        {
            // Tells App that this child form is now active.
            App.ChildFormActivated();
        }
        private void RenumberingEditSheet_Closed(object sender, EventArgs e)
        {
            // Tells App that this child form has closed, on Apply and on Cancel alike.
            App.ChildFormClosed();
        }

        //***************************************************************************
		// Events
		//***************************************************************************

        private void txtFPI1_TextChanged(object sender, EventArgs e)
        {
            // Format_FPI takes the caret position by ref and returns it adjusted, so the caret
            // stays in place after reformatting. If the formatted text differs, assigning Text
            // raises TextChanged again, and the result is formatted once more.
            int p = txtFPI1.SelectionStart;
            txtFPI1.Text = App.MainForm.Format_FPI(txtFPI1.Text, ref p);
            txtFPI1.SelectionStart = p;
        }

        private void txtFPI2_TextChanged(object sender, EventArgs e)
        {
            // Same caret-preserving reformat as the first FPI box.
            int p = txtFPI2.SelectionStart;
            txtFPI2.Text = App.MainForm.Format_FPI(txtFPI2.Text, ref p);
            txtFPI2.SelectionStart = p;
        }
      
        private void btnApply_Click(object sender, EventArgs e)
        {
            // On success ApplyChanges closes the form itself; on failure the form stays open.
            ApplyChanges();
        }
        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Nothing is written on Cancel, because rows are only changed inside ApplyChanges.
            this.Close();
        }
	}
}
