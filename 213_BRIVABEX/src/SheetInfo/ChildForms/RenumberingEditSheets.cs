/*
 * Applies one set of field values to every sheet row that was selected in the navigator grid when
 * the form opened. On load, FormLoad copies the grid's selection into each row's "Selected" column
 * and counts it, fills the dropdowns from the application, and relabels the field list. DoLayout
 * then enables only the input controls whose entry is ticked in checkedListBox1 and clears the
 * others. Apply asks for confirmation, writes each ticked field into the selected rows with the
 * view's sort turned off, and restores the sort and the grid selection. It then recomputes
 * component names and sequence numbers for rows flagged in "Mark". The checked-list indexes 0 to
 * 13 are the shared key between DoLayout and ApplyChanges, so both must change together.
 */
#region Using directives

using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace BRIVABEX.SheetInfo.ChildForms
    {
    /// <summary>
    /// A child form that is opened, activated and closed under the application object, which it
    /// notifies through ChildFormActivated and ChildFormClosed.
    /// </summary>
    internal class RenumberingEditSheets : System.Windows.Forms.Form
        {
        #region Class field members
        /// <summary>
        /// Gives access to the navigator data, the main form, settings, message boxes and the
        /// sheet-number helpers that every step below uses.
        /// </summary>
        private Application App;

        /// <summary>
        /// Assigned in FormLoad from the application's navigator data set.
        /// </summary>
        private System.Data.DataSet DS;
        /// <summary>
        /// The navigator grid: its selection is read in FormLoad and rewritten after Apply, using
        /// the same row index as DV.
        /// </summary>
        private System.Windows.Forms.DataGrid DG;
        /// <summary>
        /// The grid's DataSource cast to a DataView. All reads and writes of rows go through it, so
        /// DV[i] must be the row the grid shows at index i.
        /// </summary>
        private System.Data.DataView DV;
        /// <summary>
        /// The number of grid rows selected at load. It is shown in the title bar and in the
        /// confirmation text and is not recounted after load.
        /// </summary>
        private int SelectedCount;
        #endregion

        #region Windows form designer controls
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
        private System.Windows.Forms.ComboBox cboPrintStyle;
        private System.Windows.Forms.Label lblPrintStyle;
        private System.ComponentModel.Container components = null;
        #endregion

        /// <summary>
        /// Only stores the application object. Data loading waits for the Load event, so App is set
        /// before FormLoad needs it.
        /// </summary>
        internal RenumberingEditSheets(Application app)
            {
            App = app;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            }
        #region Clean up any resources being used
        /// <summary>
        /// Releases designer components when disposing explicitly, then lets the base form release
        /// the window.
        /// </summary>
        protected override void Dispose(bool disposing)
            {
            if (disposing)
                {
                if (components != null)
                    {
                    components.Dispose();
                    }
                }
            base.Dispose(disposing);
            }
        #endregion
        #region Windows form designer generated code
        /// <summary>
        /// Builds the controls. The order of the checkedListBox1 items fixes indexes 0 to 13, which
        /// DoLayout and ApplyChanges test by number. No item starts ticked and cboSheetRevision
        /// starts disabled.
        /// </summary>
        private void InitializeComponent()
            {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RenumberingEditSheets));
            this.panel1 = new System.Windows.Forms.Panel();
            this.cboPrintStyle = new System.Windows.Forms.ComboBox();
            this.lblPrintStyle = new System.Windows.Forms.Label();
            this.lblEngineeringRecord = new System.Windows.Forms.Label();
            this.cboEngineeringRecord = new System.Windows.Forms.ComboBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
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
            this.lblSheetRevision = new System.Windows.Forms.Label();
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
            this.panel1.Controls.Add(this.cboPrintStyle);
            this.panel1.Controls.Add(this.lblPrintStyle);
            this.panel1.Controls.Add(this.lblEngineeringRecord);
            this.panel1.Controls.Add(this.cboEngineeringRecord);
            this.panel1.Controls.Add(this.groupBox1);
            this.panel1.Controls.Add(this.chkAllowPlot);
            this.panel1.Controls.Add(this.cboSheetRevision);
            this.panel1.Controls.Add(this.lblDigitalSignature);
            this.panel1.Controls.Add(this.cboDigitalSignature);
            this.panel1.Controls.Add(this.txtProjectDescription2);
            this.panel1.Controls.Add(this.chkObsolete);
            this.panel1.Controls.Add(this.txtSheetNumber);
            this.panel1.Controls.Add(this.lblSheetNumber);
            this.panel1.Controls.Add(this.txtRoadNumber);
            this.panel1.Controls.Add(this.lblRoadNumber);
            this.panel1.Controls.Add(this.cboCounty1);
            this.panel1.Controls.Add(this.lblCounty1);
            this.panel1.Controls.Add(this.cboCounty2);
            this.panel1.Controls.Add(this.lblCounty2);
            this.panel1.Controls.Add(this.txtFPI1);
            this.panel1.Controls.Add(this.txtFPI2);
            this.panel1.Controls.Add(this.lblFPI1);
            this.panel1.Controls.Add(this.lblFPI2);
            this.panel1.Controls.Add(this.txtSheetDescription1);
            this.panel1.Controls.Add(this.txtSheetDescription2);
            this.panel1.Controls.Add(this.lblSheetDescription);
            this.panel1.Controls.Add(this.txtProjectDescription1);
            this.panel1.Controls.Add(this.lblProjectDescription);
            this.panel1.Controls.Add(this.btnApply);
            this.panel1.Controls.Add(this.btnCancel);
            this.panel1.Controls.Add(this.lblSheetRevision);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(168, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(604, 275);
            this.panel1.TabIndex = 3;
            // 
            // cboPrintStyle
            // 
            this.cboPrintStyle.ForeColor = System.Drawing.Color.Red;
            this.cboPrintStyle.Location = new System.Drawing.Point(381, 71);
            this.cboPrintStyle.Name = "cboPrintStyle";
            this.cboPrintStyle.Size = new System.Drawing.Size(214, 21);
            this.cboPrintStyle.TabIndex = 14;
            // 
            // lblPrintStyle
            // 
            this.lblPrintStyle.Location = new System.Drawing.Point(379, 57);
            this.lblPrintStyle.Name = "lblPrintStyle";
            this.lblPrintStyle.Size = new System.Drawing.Size(88, 14);
            this.lblPrintStyle.TabIndex = 185;
            this.lblPrintStyle.Text = "Print Style";
            // 
            // lblEngineeringRecord
            // 
            this.lblEngineeringRecord.Location = new System.Drawing.Point(379, 145);
            this.lblEngineeringRecord.Name = "lblEngineeringRecord";
            this.lblEngineeringRecord.Size = new System.Drawing.Size(164, 14);
            this.lblEngineeringRecord.TabIndex = 154;
            this.lblEngineeringRecord.Text = "Add Engineering Record Cell";
            // 
            // cboEngineeringRecord
            // 
            this.cboEngineeringRecord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEngineeringRecord.Location = new System.Drawing.Point(381, 159);
            this.cboEngineeringRecord.Name = "cboEngineeringRecord";
            this.cboEngineeringRecord.Size = new System.Drawing.Size(214, 21);
            this.cboEngineeringRecord.TabIndex = 16;
            // 
            // groupBox1
            // 
            this.groupBox1.Location = new System.Drawing.Point(370, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(2, 258);
            this.groupBox1.TabIndex = 152;
            this.groupBox1.TabStop = false;
            // 
            // chkAllowPlot
            // 
            this.chkAllowPlot.Location = new System.Drawing.Point(447, 30);
            this.chkAllowPlot.Name = "chkAllowPlot";
            this.chkAllowPlot.Size = new System.Drawing.Size(74, 18);
            this.chkAllowPlot.TabIndex = 12;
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
            this.cboSheetRevision.Location = new System.Drawing.Point(381, 31);
            this.cboSheetRevision.Name = "cboSheetRevision";
            this.cboSheetRevision.Size = new System.Drawing.Size(52, 21);
            this.cboSheetRevision.TabIndex = 11;
            // 
            // lblDigitalSignature
            // 
            this.lblDigitalSignature.Location = new System.Drawing.Point(380, 101);
            this.lblDigitalSignature.Name = "lblDigitalSignature";
            this.lblDigitalSignature.Size = new System.Drawing.Size(122, 14);
            this.lblDigitalSignature.TabIndex = 148;
            this.lblDigitalSignature.Text = "Digital Signature Note";
            // 
            // cboDigitalSignature
            // 
            this.cboDigitalSignature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDigitalSignature.Location = new System.Drawing.Point(381, 115);
            this.cboDigitalSignature.Name = "cboDigitalSignature";
            this.cboDigitalSignature.Size = new System.Drawing.Size(214, 21);
            this.cboDigitalSignature.TabIndex = 15;
            // 
            // txtProjectDescription2
            // 
            this.txtProjectDescription2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtProjectDescription2.Location = new System.Drawing.Point(9, 197);
            this.txtProjectDescription2.MaxLength = 60;
            this.txtProjectDescription2.Name = "txtProjectDescription2";
            this.txtProjectDescription2.Size = new System.Drawing.Size(350, 20);
            this.txtProjectDescription2.TabIndex = 10;
            // 
            // chkObsolete
            // 
            this.chkObsolete.Location = new System.Drawing.Point(527, 30);
            this.chkObsolete.Name = "chkObsolete";
            this.chkObsolete.Size = new System.Drawing.Size(74, 21);
            this.chkObsolete.TabIndex = 13;
            this.chkObsolete.Text = "Obsolete";
            // 
            // txtSheetNumber
            // 
            this.txtSheetNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetNumber.Location = new System.Drawing.Point(9, 31);
            this.txtSheetNumber.MaxLength = 8;
            this.txtSheetNumber.Name = "txtSheetNumber";
            this.txtSheetNumber.Size = new System.Drawing.Size(88, 20);
            this.txtSheetNumber.TabIndex = 1;
            // 
            // lblSheetNumber
            // 
            this.lblSheetNumber.Location = new System.Drawing.Point(8, 17);
            this.lblSheetNumber.Name = "lblSheetNumber";
            this.lblSheetNumber.Size = new System.Drawing.Size(82, 14);
            this.lblSheetNumber.TabIndex = 139;
            this.lblSheetNumber.Text = "Sheet Number";
            // 
            // txtRoadNumber
            // 
            this.txtRoadNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtRoadNumber.Location = new System.Drawing.Point(9, 71);
            this.txtRoadNumber.MaxLength = 7;
            this.txtRoadNumber.Name = "txtRoadNumber";
            this.txtRoadNumber.Size = new System.Drawing.Size(88, 20);
            this.txtRoadNumber.TabIndex = 4;
            // 
            // lblRoadNumber
            // 
            this.lblRoadNumber.Location = new System.Drawing.Point(8, 58);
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
            this.cboCounty1.Location = new System.Drawing.Point(235, 31);
            this.cboCounty1.Name = "cboCounty1";
            this.cboCounty1.Size = new System.Drawing.Size(126, 21);
            this.cboCounty1.Sorted = true;
            this.cboCounty1.TabIndex = 3;
            // 
            // lblCounty1
            // 
            this.lblCounty1.Location = new System.Drawing.Point(235, 17);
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
            this.cboCounty2.Location = new System.Drawing.Point(235, 71);
            this.cboCounty2.Name = "cboCounty2";
            this.cboCounty2.Size = new System.Drawing.Size(126, 21);
            this.cboCounty2.Sorted = true;
            this.cboCounty2.TabIndex = 6;
            // 
            // lblCounty2
            // 
            this.lblCounty2.Location = new System.Drawing.Point(235, 58);
            this.lblCounty2.Name = "lblCounty2";
            this.lblCounty2.Size = new System.Drawing.Size(66, 14);
            this.lblCounty2.TabIndex = 142;
            this.lblCounty2.Text = "County 2";
            // 
            // txtFPI1
            // 
            this.txtFPI1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtFPI1.Location = new System.Drawing.Point(109, 31);
            this.txtFPI1.MaxLength = 14;
            this.txtFPI1.Name = "txtFPI1";
            this.txtFPI1.Size = new System.Drawing.Size(114, 20);
            this.txtFPI1.TabIndex = 2;
            this.txtFPI1.TextChanged += new System.EventHandler(this.txtFPI1_TextChanged);
            // 
            // txtFPI2
            // 
            this.txtFPI2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtFPI2.Location = new System.Drawing.Point(109, 71);
            this.txtFPI2.MaxLength = 14;
            this.txtFPI2.Name = "txtFPI2";
            this.txtFPI2.Size = new System.Drawing.Size(114, 20);
            this.txtFPI2.TabIndex = 5;
            this.txtFPI2.TextChanged += new System.EventHandler(this.txtFPI2_TextChanged);
            // 
            // lblFPI1
            // 
            this.lblFPI1.Location = new System.Drawing.Point(107, 17);
            this.lblFPI1.Name = "lblFPI1";
            this.lblFPI1.Size = new System.Drawing.Size(115, 14);
            this.lblFPI1.TabIndex = 143;
            this.lblFPI1.Text = "Financial Project ID 1";
            // 
            // lblFPI2
            // 
            this.lblFPI2.Location = new System.Drawing.Point(107, 58);
            this.lblFPI2.Name = "lblFPI2";
            this.lblFPI2.Size = new System.Drawing.Size(118, 14);
            this.lblFPI2.TabIndex = 144;
            this.lblFPI2.Text = "Financial Project ID 2";
            // 
            // txtSheetDescription1
            // 
            this.txtSheetDescription1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetDescription1.Location = new System.Drawing.Point(9, 115);
            this.txtSheetDescription1.MaxLength = 60;
            this.txtSheetDescription1.Name = "txtSheetDescription1";
            this.txtSheetDescription1.Size = new System.Drawing.Size(350, 20);
            this.txtSheetDescription1.TabIndex = 7;
            // 
            // txtSheetDescription2
            // 
            this.txtSheetDescription2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetDescription2.Location = new System.Drawing.Point(9, 135);
            this.txtSheetDescription2.MaxLength = 60;
            this.txtSheetDescription2.Name = "txtSheetDescription2";
            this.txtSheetDescription2.Size = new System.Drawing.Size(350, 20);
            this.txtSheetDescription2.TabIndex = 8;
            // 
            // lblSheetDescription
            // 
            this.lblSheetDescription.Location = new System.Drawing.Point(8, 101);
            this.lblSheetDescription.Name = "lblSheetDescription";
            this.lblSheetDescription.Size = new System.Drawing.Size(120, 14);
            this.lblSheetDescription.TabIndex = 145;
            this.lblSheetDescription.Text = "Sheet Description";
            // 
            // txtProjectDescription1
            // 
            this.txtProjectDescription1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtProjectDescription1.Location = new System.Drawing.Point(9, 177);
            this.txtProjectDescription1.MaxLength = 60;
            this.txtProjectDescription1.Name = "txtProjectDescription1";
            this.txtProjectDescription1.Size = new System.Drawing.Size(350, 20);
            this.txtProjectDescription1.TabIndex = 9;
            // 
            // lblProjectDescription
            // 
            this.lblProjectDescription.Location = new System.Drawing.Point(8, 163);
            this.lblProjectDescription.Name = "lblProjectDescription";
            this.lblProjectDescription.Size = new System.Drawing.Size(160, 14);
            this.lblProjectDescription.TabIndex = 146;
            this.lblProjectDescription.Text = "Project Description";
            // 
            // btnApply
            // 
            this.btnApply.Location = new System.Drawing.Point(384, 238);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(100, 24);
            this.btnApply.TabIndex = 17;
            this.btnApply.Text = "&Apply";
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(491, 238);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(100, 24);
            this.btnCancel.TabIndex = 18;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblSheetRevision
            // 
            this.lblSheetRevision.Location = new System.Drawing.Point(381, 17);
            this.lblSheetRevision.Name = "lblSheetRevision";
            this.lblSheetRevision.Size = new System.Drawing.Size(58, 14);
            this.lblSheetRevision.TabIndex = 149;
            this.lblSheetRevision.Text = "Revision";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.panCheckedListBox);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(168, 275);
            this.panel2.TabIndex = 2;
            // 
            // panCheckedListBox
            // 
            this.panCheckedListBox.BackColor = System.Drawing.Color.White;
            this.panCheckedListBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panCheckedListBox.Controls.Add(this.checkedListBox1);
            this.panCheckedListBox.Location = new System.Drawing.Point(9, 31);
            this.panCheckedListBox.Name = "panCheckedListBox";
            this.panCheckedListBox.Padding = new System.Windows.Forms.Padding(2, 2, 0, 0);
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
            "Revision Level",
            "Plot Status",
            "Obsolete Status",
            "Print Style",
            "Digital Signature Note",
            "Engineering Record"});
            this.checkedListBox1.Location = new System.Drawing.Point(2, 2);
            this.checkedListBox1.Name = "checkedListBox1";
            this.checkedListBox1.Size = new System.Drawing.Size(146, 225);
            this.checkedListBox1.TabIndex = 0;
            this.checkedListBox1.SelectedIndexChanged += new System.EventHandler(this.checkedListBox1_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 17);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(140, 16);
            this.label1.TabIndex = 1;
            this.label1.Text = "Fields To Update";
            // 
            // RenumberingEditSheets
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(772, 275);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panel2);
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
            this.panel1.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panCheckedListBox.ResumeLayout(false);
            this.ResumeLayout(false);

            }
        #endregion
        /// <summary>
        /// Runs once from the Load event. It records the selection, fills the lists, relabels the
        /// fields, and finally calls DoLayout so every input starts disabled.
        /// </summary>
        private void FormLoad()
            {
            // Count the number of selected sheets
            SelectedCount = 0;
            // Any exception while reaching the grid or marking rows is swallowed. The count then
            // covers only the rows handled before the failure.
            try
                {
                this.DS = App.NavigatorDataSet;
                this.DG = App.MainForm.NavigatorView.dataGrid1;
                this.DV = (DataView)this.DG.DataSource;
                // The selection is stored in each row's "Selected" column rather than kept as
                // indexes, so it stays with the row when ApplyChanges changes the view's sort. For
                // example, with rows 0 and 2 of three selected, the flags become true, false, true
                // and the title ends in "- (2) Selected".
                for (int i = 0; i < this.DV.Count; i++)
                    {
                    if (this.DG.IsSelected(i))
                        {
                        this.DV[i].Row["Selected"] = true;
                        SelectedCount += 1;
                        }
                    else
                        {
                        this.DV[i].Row["Selected"] = false;
                        }
                    }
                }
            catch
                {
                }
            // The count is appended to the designer caption.
            this.Text = this.Text + " - (" + SelectedCount.ToString() + ") Selected";

            // Create the list of digital signatures available to use
            App.Settings.CreateDigitalSignaturesList(cboDigitalSignature.Items);

            // List of engineering records list
            App.Settings.CreateEngineeringRecordList(this.cboEngineeringRecord.Items);

            // List of print styles from Sheet Compiler XML database
            App.SheetInfo.PrintOrganizer_CreateAvailablePrintStylesList(this.cboPrintStyle.Items);

            // Set the labels from the user defined labels file
            BRIVABEX.SheetInfo.Views.Labels Labels = new BRIVABEX.SheetInfo.Views.Labels(App);
            // Each label takes its text from the labels file, or from the given default, and the
            // matching checked-list entry (0 to 7) is overwritten so both show the same name. The
            // FPI and County pairs share one key each, with " 1" or " 2" added. Entries 8 to 13
            // keep their designer text.
            this.lblSheetNumber.Text = Labels.GetLabelText("SheetNumber", "Sheet Number");
            this.checkedListBox1.Items[0] = this.lblSheetNumber.Text;
            this.lblRoadNumber.Text = Labels.GetLabelText("RoadNumber", "Road Number");
            this.checkedListBox1.Items[1] = this.lblRoadNumber.Text;
            this.lblFPI1.Text = Labels.GetLabelText("FPI", "Financial Project ID") + " 1";
            this.checkedListBox1.Items[2] = this.lblFPI1.Text;
            this.lblFPI2.Text = Labels.GetLabelText("FPI", "Financial Project ID") + " 2";
            this.checkedListBox1.Items[3] = this.lblFPI2.Text;
            this.lblCounty1.Text = Labels.GetLabelText("County", "County") + " 1";
            this.checkedListBox1.Items[4] = this.lblCounty1.Text;
            this.lblCounty2.Text = Labels.GetLabelText("County", "County") + " 2";
            this.checkedListBox1.Items[5] = this.lblCounty2.Text;
            this.lblSheetDescription.Text = Labels.GetLabelText("SheetDescription", "Sheet Description");
            this.checkedListBox1.Items[6] = this.lblSheetDescription.Text;
            this.lblProjectDescription.Text = Labels.GetLabelText("ProjectDescription", "Project Description");
            this.checkedListBox1.Items[7] = this.lblProjectDescription.Text;

            // Disables and clears every input, because no list item is ticked yet.
            this.DoLayout();
            }
        /// <summary>
        /// For each index 0 to 13, a Checked item enables its control or controls. Any other state
        /// disables them and clears their value, so unticking a field discards what was typed
        /// there.
        /// </summary>
        private void DoLayout()
            {
            // Sheet Number
            if (this.checkedListBox1.GetItemCheckState(0) == CheckState.Checked)
                {
                this.txtSheetNumber.Enabled = true;
                }
            else
                {
                this.txtSheetNumber.Enabled = false;
                this.txtSheetNumber.Text = "";
                }

            // Road Number
            if (this.checkedListBox1.GetItemCheckState(1) == CheckState.Checked)
                {
                this.txtRoadNumber.Enabled = true;
                }
                else
                {
                this.txtRoadNumber.Enabled = false;
                this.txtRoadNumber.Text = "";
                }

            // FPI 1
            if (this.checkedListBox1.GetItemCheckState(2) == CheckState.Checked)
                {
                this.txtFPI1.Enabled = true;
                // Fill in the configured financial project ID when empty
                if (this.txtFPI1.Text.Length <= 0)
                    {
                    // An empty FPI 1 box is filled with the trimmed result of a config-expansion
                    // request sent through App.SendMessage. Setting Text fires
                    // txtFPI1_TextChanged, which reformats the value.
                    string Value = App.SendMessage("ExpandConfigValue:PELTELIN_FIN");
                    Value = Value.Trim();
                    this.txtFPI1.Text = Value;
                    }
                }
                else
                {
                this.txtFPI1.Enabled = false;
                // Clearing the text also fires txtFPI1_TextChanged, with an empty string.
                this.txtFPI1.Text = "";
                }

            // FPI 2
            if (this.checkedListBox1.GetItemCheckState(3) == CheckState.Checked)
                {
                this.txtFPI2.Enabled = true;
                }
            else
                {
                this.txtFPI2.Enabled = false;
                this.txtFPI2.Text = "";
                }

            // County 1
            if (this.checkedListBox1.GetItemCheckState(4) == CheckState.Checked)
                {
                this.cboCounty1.Enabled = true;
                }
            else
                {
                this.cboCounty1.Enabled = false;
                this.cboCounty1.Text = "";
                }

            // County 2
            if (this.checkedListBox1.GetItemCheckState(5) == CheckState.Checked)
                {
                this.cboCounty2.Enabled = true;
                }
            else
                {
                this.cboCounty2.Enabled = false;
                this.cboCounty2.Text = "";
                }

            // Sheet Description
            if (this.checkedListBox1.GetItemCheckState(6) == CheckState.Checked)
                {
                this.txtSheetDescription1.Enabled = true;
                this.txtSheetDescription2.Enabled = true;
                }
            else
                {
                this.txtSheetDescription1.Enabled = false;
                this.txtSheetDescription2.Enabled = false;
                this.txtSheetDescription1.Text = "";
                this.txtSheetDescription2.Text = "";
                }

            // Project Description
            if (this.checkedListBox1.GetItemCheckState(7) == CheckState.Checked)
                {
                this.txtProjectDescription1.Enabled = true;
                this.txtProjectDescription2.Enabled = true;
                }
            else
                {
                this.txtProjectDescription1.Enabled = false;
                this.txtProjectDescription2.Enabled = false;
                this.txtProjectDescription1.Text = "";
                this.txtProjectDescription2.Text = "";
                }

            //SheetRevision
            if (this.checkedListBox1.GetItemCheckState(8) == CheckState.Checked)
                {
                this.cboSheetRevision.Enabled = true;
                }
            else
                {
                this.cboSheetRevision.Enabled = false;
                // Setting the index to -1 removes the selection, so the Text read in ApplyChanges
                // would be empty.
                this.cboSheetRevision.SelectedIndex = -1;
                }

            // Allow Plot
            if (this.checkedListBox1.GetItemCheckState(9) == CheckState.Checked)
                {
                this.chkAllowPlot.Enabled = true;
                }
            else
                {
                this.chkAllowPlot.Enabled = false;
                this.chkAllowPlot.Checked = false;
                }

            // Obsolete
            if (this.checkedListBox1.GetItemCheckState(10) == CheckState.Checked)
                {
                this.chkObsolete.Enabled = true;
                }
            else
                {
                this.chkObsolete.Enabled = false;
                this.chkObsolete.Checked = false;
                }

            // PrintStyle
            if (this.checkedListBox1.GetItemCheckState(11) == CheckState.Checked)
                {
                this.cboPrintStyle.Enabled = true;
                }
            else
                {
                this.cboPrintStyle.Enabled = false;
                this.cboPrintStyle.SelectedIndex = -1;
                }

            //DigitalSignature
            if (this.checkedListBox1.GetItemCheckState(12) == CheckState.Checked)
                {
                this.cboDigitalSignature.Enabled = true;
                }
            else
                {
                this.cboDigitalSignature.Enabled = false;
                this.cboDigitalSignature.SelectedIndex = -1;
                }

            // EngineeringRecord
            if (this.checkedListBox1.GetItemCheckState(13) == CheckState.Checked)
                {
                this.cboEngineeringRecord.Enabled = true;
                }
            else
                {
                this.cboEngineeringRecord.Enabled = false;
                this.cboEngineeringRecord.SelectedIndex = -1;
                }
            }
        /// <summary>
        /// Confirms with the user, writes the ticked fields into each selected row, and
        /// recalculates component data where needed. The form closes only when every step succeeds.
        /// </summary>
        private void ApplyChanges()
            {
            // Give the user a chance to bail out of updating these sheets
            try
                {
                string Message = "This will modify the specified datafield values for the selected (";
                Message += this.SelectedCount.ToString() + ") sheets.\n\n";
                Message += "Select 'OK' to apply these changes.\n";
                // ShowMessageBox returns the chosen button's name as text. Only "Cancel" stops the
                // update, and a failure while showing the box also stops it.
                string Answer = App.ShowMessageBox(Message, "Warning!", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, 2);
                if (Answer == "Cancel")
                    {
                    return;
                    }
                }
            catch (Exception ex)
                {
                App.ShowExceptionBox(ex);
                return;
                }

            // Do the data updates . . .
            string savedSort = null;
            // Rows written before an exception in this block keep their new values. The catch only
            // restores the sort and reports the error.
            try
                {
                // The entry is trimmed once here. After the first selected row it is overwritten
                // with its normalized form, so later rows re-parse that normalized text rather
                // than the raw input.
                string SheetNumberSave = this.txtSheetNumber.Text.Trim();
                string SheetNumberPrefix = "";
                string SheetNumber;
                string SheetNumberSuffix;
                int SheetNumberValue = 0;

                // The sheet sequence number's are required to be a sequence lowest to highest
                // Store the current sort specification
                int i;
                // The sort is saved and cleared so that editing fields that are sort keys cannot
                // move rows while the loop walks DV by index.
                savedSort = this.DV.Sort;

                // disable the sorting of the data
                this.DV.Sort = "";

                bool DoRecalc = false;
                // Every row's Mark is cleared first, so that only rows flagged in this run reach
                // the recalculation pass.
                for (i = 0; i < this.DV.Count; i++)
                    {
                    // set the flag to false
                    this.DV[i].Row["Mark"] = false;

                    // Only rows flagged in FormLoad are changed. Each ticked field is copied as
                    // text, so a ticked but empty input writes an empty value, and unticked fields
                    // are left as they were.
                    if ((bool)this.DV[i].Row["Selected"])
                        {
                        //---------------------------------------------------
                        // Road Number
                        if (this.checkedListBox1.GetItemCheckState(1) == CheckState.Checked)
                            {
                            this.DV[i].Row["StateRoadNumber"] = this.txtRoadNumber.Text;
                            }

                        // FPI 1
                        if (this.checkedListBox1.GetItemCheckState(2) == CheckState.Checked)
                            {
                            this.DV[i].Row["FPI1"] = this.txtFPI1.Text;
                            }

                        // FPI 2
                        if (this.checkedListBox1.GetItemCheckState(3) == CheckState.Checked)
                            {
                            this.DV[i].Row["FPI2"] = this.txtFPI2.Text;
                            }

                        // County 1
                        if (this.checkedListBox1.GetItemCheckState(4) == CheckState.Checked)
                            {
                            this.DV[i].Row["County1"] = this.cboCounty1.Text;
                            }

                        // County 2
                        if (this.checkedListBox1.GetItemCheckState(5) == CheckState.Checked)
                            {
                            this.DV[i].Row["County2"] = this.cboCounty2.Text;
                            }

                        // Sheet Description
                        if (this.checkedListBox1.GetItemCheckState(6) == CheckState.Checked)
                            {
                            this.DV[i].Row["SheetDescription1"] = this.txtSheetDescription1.Text;
                            this.DV[i].Row["SheetDescription2"] = this.txtSheetDescription2.Text;
                            }

                        // Project Description
                        if (this.checkedListBox1.GetItemCheckState(7) == CheckState.Checked)
                            {
                            this.DV[i].Row["ProjectDescription1"] = this.txtProjectDescription1.Text;
                            this.DV[i].Row["ProjectDescription2"] = this.txtProjectDescription2.Text;
                            }

                        // SheetRevison
                        if (this.checkedListBox1.GetItemCheckState(8) == CheckState.Checked)
                            {
                            this.DV[i].Row["SheetRevision"] = this.cboSheetRevision.Text;
                            }

                        // Allow Plot
                        if (this.checkedListBox1.GetItemCheckState(9) == CheckState.Checked)
                            {
                            // Plot and Obsolete are written as booleans from the checkbox state.
                            if (this.chkAllowPlot.CheckState == CheckState.Checked)
                                this.DV[i].Row["Plot"] = true;
                            else
                                this.DV[i].Row["Plot"] = false;
                            }

                        // Obsolete
                        if (this.checkedListBox1.GetItemCheckState(10) == CheckState.Checked)
                            {
                            if (this.chkObsolete.CheckState == CheckState.Checked)
                                this.DV[i].Row["Obsolete"] = true;
                            else
                                this.DV[i].Row["Obsolete"] = false;
                            }

                        // PrintStyle
                        if (this.checkedListBox1.GetItemCheckState(11) == CheckState.Checked)
                            {
                            this.DV[i].Row["PrintStyle"] = this.cboPrintStyle.Text;
                            }

                        // DigitalSignature
                        if (this.checkedListBox1.GetItemCheckState(12) == CheckState.Checked)
                            {
                            this.DV[i].Row["DigitalSignature"] = this.cboDigitalSignature.Text;
                            }

                        // EngineeringRecord
                        if (this.checkedListBox1.GetItemCheckState(13) == CheckState.Checked)
                            {
                            this.DV[i].Row["EngineeringRecord"] = this.cboEngineeringRecord.Text;
                            }

                        // do the SheetNumber last to maintain backwards compatibility
                        // because we need to flag the sheets so we can fix whacked
                        // sheet sequence numbers
                        if (this.checkedListBox1.GetItemCheckState(0) == CheckState.Checked)
                            {
                            // save the old component name for reference later
                            string OldSheetComponent = this.DV[i].Row["SheetComponent"].ToString();
                            // The old sheet number and its prefix are read before the new number
                            // is written, so that a change of component can be detected below.
                            string OldSheetNumberValue = this.DV[i].Row["SheetNumber"].ToString();
                            string OldSheetComponentPrefix = App.SheetInfo.GetSheetNumberPrefix(OldSheetNumberValue);

                            // Get updated sheet number
                            if (SheetNumberSave.Length > 0)
                                {
                                SheetNumber = "";
                                SheetNumberSuffix = "";
                                // Splits the entry into prefix, number and suffix. A non-empty
                                // prefix gets "-" added. The number goes through int.Parse, which
                                // drops leading zeros: segments "A", "007", "B" rebuild as "A-7B".
                                // Non-digit text or an overflow throws into the catch. An empty
                                // entry stays empty and clears the row's number.
                                App.SheetInfo.GetSheetNumberSegments(SheetNumberSave, out SheetNumberPrefix, out SheetNumber, out SheetNumberSuffix);
                                if (SheetNumberPrefix.Length > 0)
                                    {
                                    SheetNumberPrefix += "-";
                                    }
                                SheetNumberValue = 0;
                                if (SheetNumber.Length > 0)
                                    {
                                    SheetNumberValue = int.Parse(SheetNumber);
                                    }
                                SheetNumberSave = SheetNumberPrefix + SheetNumberValue.ToString() + SheetNumberSuffix;
                                }

                            // Update sheet number datafield
                            this.DV[i].Row["SheetNumber"] = SheetNumberSave;
                            // The display column is derived from the stored number by
                            // FormatSheetNumber, so the two always change together.
                            this.DV[i].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(SheetNumberSave);

                            // if component name not overridden
                            bool DoOverride = (bool)this.DV[i].Row["SheetComponentOverride"];
                            if (!DoOverride)
                                {
                                // get prefix for new sheet number
                                SheetNumberPrefix = App.SheetInfo.GetSheetNumberPrefix(SheetNumberSave);

                                // get range information from dgn filename
                                string FileName = this.DV[i].Row["Filename"].ToString();
                                // Normalizes the stored path to backslashes with one leading
                                // separator and prefixes the project root. For example,
                                // "dgn/a.dgn" becomes root + "\dgn\a.dgn". An empty Filename makes
                                // FileName[0] throw into the catch.
                                FileName = FileName.Replace("/", "\\");
                                if (FileName[0] != '\\')
                                    {
                                    FileName = "\\" + FileName;
                                    }
                                FileName = App.MainForm.NavigatorRootProjectFolder + FileName;

                                // calculate the sheet component name and sequence number
                                string NewSheetComponent = "";
                                int NewSheetComponentSequence = 0;
                                // Only the component name is compared here. The new sequence
                                // number is written later, in the recalculation pass.
                                App.SheetInfo.GetSheetComponentInfo(
                                    SheetNumberSave,
                                    FileName,
                                    out NewSheetComponentSequence,
                                    out NewSheetComponent);

                                // determine if the component has changed
                                if (NewSheetComponent != OldSheetComponent)
                                    {
                                    // Flag unless the old and new sheet numbers both exist and share their prefix
                                    if (SheetNumberSave.Length <= 0 || OldSheetNumberValue.Length <= 0 || SheetNumberPrefix != OldSheetComponentPrefix)
                                        {
                                        this.DV[i].Row["Mark"] = true;
                                        DoRecalc = true;
                                        }
                                    }
                                }
                            }
                        }
                    }

                // restore the sort order
                this.DV.Sort = savedSort;

                // update the grid data selection
                for (i = 0; i < this.DV.Count; i++)
                    {
                    // The grid is reselected from each row's own flag, so the same sheets stay
                    // highlighted after reordering. The flag is then cleared so it does not carry
                    // over to the next use of the form.
                    if ((bool)this.DV[i].Row["Selected"])
                        {
                        this.DG.Select(i);
                        }
                    else
                        {
                        this.DG.UnSelect(i);
                        }
                    this.DV[i].Row["Selected"] = false;
                    }

                // check if we need to recalculate sequence numbers
                if (DoRecalc)
                    {
                    // Walks the view by index. Only rows marked above get a new sequence number
                    // and component name from GetSheetComponentInfo.
                    i = 0;
                    while (i < this.DV.Count)
                        {
                        // When a write changes DV.Count, a different row may now sit at position
                        // i. The index is therefore advanced only when the count is unchanged.
                        int previouscount = this.DV.Count;
                        if ((bool)this.DV[i].Row["Mark"])
                            {
                            SheetNumberSave = this.DV[i].Row["SheetNumber"].ToString();
                            string FileName = this.DV[i].Row["Filename"].ToString();
                            FileName = FileName.Replace("/", "\\");
                            if (FileName[0] != '\\')
                                {
                                FileName = "\\" + FileName;
                                }
                            FileName = App.MainForm.NavigatorRootProjectFolder + FileName;
                            string SaveComponent = "";
                            int SaveValue = 0;
                            App.SheetInfo.GetSheetComponentInfo(SheetNumberSave, FileName, out SaveValue, out SaveComponent);
                            // The sequence number is stored as text.
                            this.DV[i].Row["SheetComponentSequence"] = SaveValue.ToString();
                            this.DV[i].Row["SheetComponent"] = SaveComponent;
                            }
                        // the data rows change with the sheet group, so stay on the same position then
                        if (previouscount == this.DV.Count)
                            {
                            i++;
                            }
                        }
                    // The navigator view is laid out again only when some sequence number was
                    // recalculated.
                    App.MainForm.NavigatorView.DoLayout();
                    }
                }
            catch (Exception ex)
                {
                // The sort is restored only if it had already been saved. The error is then shown,
                // and the form stays open with the user's inputs intact.
                if (savedSort != null)
                    {
                    this.DV.Sort = savedSort;
                    }
                App.ShowExceptionBox(ex);
                return;
                }

            // finished
            this.Close();
            }
        /// <summary>
        /// Loading is done in the Load event rather than in the constructor.
        /// </summary>
        private void RenumberingEditSheets_Load(object sender, System.EventArgs e)
            {
            FormLoad();
            }

        private void RenumberingEditSheets_Activated(object sender, System.EventArgs e)
            {
            // Tells the application that this child form is now active.
            App.ChildFormActivated();
            }
        private void RenumberingEditSheets_Closed(object sender, System.EventArgs e)
            {
            // Tells the application that this child form has closed.
            App.ChildFormClosed();
            }
        #region Form service routines
        /// <summary>
        /// Reacts to clicks in the field list by re-running DoLayout between forced repaints of the
        /// list's parent panel, so enabled states and the list redraw together.
        /// </summary>
        private void checkedListBox1_SelectedIndexChanged(object sender, EventArgs e)
            {
            this.checkedListBox1.Parent.Invalidate(true);
            this.checkedListBox1.Parent.Refresh();
            DoLayout();
            this.checkedListBox1.Parent.Invalidate(true);
            this.checkedListBox1.Parent.Refresh();
            }
        #endregion
        #region Control event procedures
        private void txtFPI1_TextChanged(object sender, EventArgs e)
            {
            // The caret position is saved, passed by reference so Format_FPI can move it, and
            // restored after the text is replaced. Assigning new text raises TextChanged again,
            // which re-enters here with the formatted value.
            int SelectionStart = this.txtFPI1.SelectionStart;
            this.txtFPI1.Text = App.MainForm.Format_FPI(this.txtFPI1.Text, ref SelectionStart);
            this.txtFPI1.SelectionStart = SelectionStart;
            }

        private void txtFPI2_TextChanged(object sender, EventArgs e)
            {
            // Same formatting as for FPI 1, applied to the second financial project ID box.
            int SelectionStart = this.txtFPI2.SelectionStart;
            this.txtFPI2.Text = App.MainForm.Format_FPI(this.txtFPI2.Text, ref SelectionStart);
            this.txtFPI2.SelectionStart = SelectionStart;
            }

        private void btnApply_Click(object sender, System.EventArgs e)
            {
            // All validation, confirmation and closing happen inside ApplyChanges.
            ApplyChanges();
            }

        private void btnCancel_Click(object sender, System.EventArgs e)
            {
            // Closes without touching any row. The Closed handler still notifies the application.
            this.Close();
            }
        #endregion
        }
    }
