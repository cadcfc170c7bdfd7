/*
 * Holds the settings for placing a cell (mode, scale and angle), with extra fields for placing
 * along an element and for filling a shape. Getter methods hand these values to the caller as
 * strings; the angle is converted to radians and the offset is signed by the chosen side. Almost
 * every edit calls InitiateCommand("PLACE_CELL") on the parent ToolSettingsForm, and a mode change
 * also resizes this control and asks the parent to resize. A preview picture box shows an embedded
 * image that SetImage picks according to which along-element control has focus. The handlers cast
 * ParentForm to ToolSettingsForm, so the control has to be hosted on that form.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.XPath;
using Bentley.MicroStation.WinForms;
using BD = Bentley.Interop.MicroStationDGN;


namespace APP.Landscape.Forms.ToolSettingsControls
{
    /// <summary>
    /// User Control to Place Cell command settings
    /// </summary>
    internal class PlaceCell : UserControl
    {
        #region --- Variables ---
        /// <summary>
        /// Assembly whose manifest resources supply the preview images; it is set in the
        /// constructor and read only by UpdatePictureBoxImage.
        /// </summary>
        private Assembly loadedAssembly;
        private System.Windows.Forms.Panel panelHeader;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtScale;
        private System.Windows.Forms.ComboBox cboMode;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox txtRotation;
        private System.Windows.Forms.TextBox txtEnd;
        private System.Windows.Forms.TextBox txtStart;
        private System.Windows.Forms.TextBox txtOffset;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.TextBox txtActiveCell;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.RadioButton radioButtonLeft;
        private System.Windows.Forms.RadioButton radioButtonRight;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.TextBox txtValue;
        private System.Windows.Forms.ComboBox cboPlaceByMode;
        private System.Windows.Forms.Panel panelAlongElementSettings;
        private System.Windows.Forms.Panel panelInsideElementSettings;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.TextBox txtColumnSpacing;
        private System.Windows.Forms.TextBox txtRowSpacing;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Cell library and name as given to SetActiveCell; both stay empty until SetActiveCell is
        /// called, and the read-only text box only displays them.
        /// </summary>
        string CellLibrary = "";
        string CellName = "";
        #endregion

        #region --- Constructure ---

        /// <summary>
        /// Constructure
        /// </summary>
        internal PlaceCell()
        {
            this.InitializeComponent();
            // The assembly is fetched after InitializeComponent and before the control is shown,
            // so it is ready when the first Paint reaches SetImage.
            BRIVABEX.Helpers.AssemblyHelper ah = new BRIVABEX.Helpers.AssemblyHelper();
            this.loadedAssembly = ah.GetAssembly();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // InitializeComponent never assigns components, so it is null here unless set
            // elsewhere; the child controls are disposed through the Controls collection by
            // base.Dispose.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region --- Component Designer generated code ---

        /// <summary>
        /// Lays out a header panel (292x108) and an along-element panel (146 high), both docked to
        /// the top, plus a fill-shape panel placed at y=260, 56 high. Because cboPlaceByMode is
        /// sorted, its items are "Count" then "Spacing"; cboMode keeps the order given.
        /// </summary>
        private void InitializeComponent()
        {
            this.panelHeader = new System.Windows.Forms.Panel();
            this.txtActiveCell = new System.Windows.Forms.TextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.txtRotation = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtScale = new System.Windows.Forms.TextBox();
            this.cboMode = new System.Windows.Forms.ComboBox();
            this.panelAlongElementSettings = new System.Windows.Forms.Panel();
            this.cboPlaceByMode = new System.Windows.Forms.ComboBox();
            this.label10 = new System.Windows.Forms.Label();
            this.radioButtonRight = new System.Windows.Forms.RadioButton();
            this.radioButtonLeft = new System.Windows.Forms.RadioButton();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.txtValue = new System.Windows.Forms.TextBox();
            this.txtEnd = new System.Windows.Forms.TextBox();
            this.txtStart = new System.Windows.Forms.TextBox();
            this.txtOffset = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.panelInsideElementSettings = new System.Windows.Forms.Panel();
            this.txtRowSpacing = new System.Windows.Forms.TextBox();
            this.txtColumnSpacing = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.panelHeader.SuspendLayout();
            this.panelAlongElementSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.panelInsideElementSettings.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelHeader
            // 
            this.panelHeader.Controls.Add(this.txtActiveCell);
            this.panelHeader.Controls.Add(this.label9);
            this.panelHeader.Controls.Add(this.txtRotation);
            this.panelHeader.Controls.Add(this.label3);
            this.panelHeader.Controls.Add(this.label2);
            this.panelHeader.Controls.Add(this.label1);
            this.panelHeader.Controls.Add(this.txtScale);
            this.panelHeader.Controls.Add(this.cboMode);
            this.panelHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelHeader.Location = new System.Drawing.Point(0, 0);
            this.panelHeader.Name = "panelHeader";
            this.panelHeader.Size = new System.Drawing.Size(292, 108);
            this.panelHeader.TabIndex = 4;
            // 
            // txtActiveCell
            // 
            this.txtActiveCell.Enabled = false;
            this.txtActiveCell.Location = new System.Drawing.Point(68, 4);
            this.txtActiveCell.Name = "txtActiveCell";
            this.txtActiveCell.ReadOnly = true;
            this.txtActiveCell.Size = new System.Drawing.Size(220, 20);
            this.txtActiveCell.TabIndex = 11;
            this.txtActiveCell.TabStop = false;
            this.txtActiveCell.Text = "Library :: Cell";
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(8, 4);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(56, 24);
            this.label9.TabIndex = 10;
            this.label9.Text = "Cell";
            this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtRotation
            // 
            this.txtRotation.Location = new System.Drawing.Point(68, 80);
            this.txtRotation.Name = "txtRotation";
            this.txtRotation.Size = new System.Drawing.Size(100, 20);
            this.txtRotation.TabIndex = 6;
            this.txtRotation.Text = "0.00";
            this.txtRotation.TextChanged += new System.EventHandler(this.txtRotation_TextChanged);
            this.txtRotation.Enter += new System.EventHandler(this.txtRotation_Enter);
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(4, 80);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(60, 23);
            this.label3.TabIndex = 8;
            this.label3.Text = "Angle";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(8, 55);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(56, 23);
            this.label2.TabIndex = 7;
            this.label2.Text = "Scale";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 29);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(56, 24);
            this.label1.TabIndex = 6;
            this.label1.Text = "Mode";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtScale
            // 
            this.txtScale.Location = new System.Drawing.Point(68, 55);
            this.txtScale.Name = "txtScale";
            this.txtScale.Size = new System.Drawing.Size(100, 20);
            this.txtScale.TabIndex = 5;
            this.txtScale.Text = "1.00000";
            this.txtScale.TextChanged += new System.EventHandler(this.txtScale_TextChanged);
            this.txtScale.Enter += new System.EventHandler(this.txtScale_Enter);
            // 
            // cboMode
            // 
            this.cboMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboMode.Items.AddRange(new object[] {
            "Along Element",
            "Fill Shape",
            "Single"});
            this.cboMode.Location = new System.Drawing.Point(68, 29);
            this.cboMode.Name = "cboMode";
            this.cboMode.Size = new System.Drawing.Size(220, 21);
            this.cboMode.TabIndex = 4;
            this.cboMode.SelectedIndexChanged += new System.EventHandler(this.cboMode_SelectedIndexChanged);
            this.cboMode.Enter += new System.EventHandler(this.cboMode_Enter);
            // 
            // panelAlongElementSettings
            // 
            this.panelAlongElementSettings.Controls.Add(this.cboPlaceByMode);
            this.panelAlongElementSettings.Controls.Add(this.label10);
            this.panelAlongElementSettings.Controls.Add(this.radioButtonRight);
            this.panelAlongElementSettings.Controls.Add(this.radioButtonLeft);
            this.panelAlongElementSettings.Controls.Add(this.pictureBox1);
            this.panelAlongElementSettings.Controls.Add(this.txtValue);
            this.panelAlongElementSettings.Controls.Add(this.txtEnd);
            this.panelAlongElementSettings.Controls.Add(this.txtStart);
            this.panelAlongElementSettings.Controls.Add(this.txtOffset);
            this.panelAlongElementSettings.Controls.Add(this.label8);
            this.panelAlongElementSettings.Controls.Add(this.label7);
            this.panelAlongElementSettings.Controls.Add(this.label6);
            this.panelAlongElementSettings.Controls.Add(this.label5);
            this.panelAlongElementSettings.Controls.Add(this.label4);
            this.panelAlongElementSettings.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelAlongElementSettings.Location = new System.Drawing.Point(0, 108);
            this.panelAlongElementSettings.Name = "panelAlongElementSettings";
            this.panelAlongElementSettings.Size = new System.Drawing.Size(292, 146);
            this.panelAlongElementSettings.TabIndex = 5;
            this.panelAlongElementSettings.Leave += new System.EventHandler(this.panelAlongElementSettings_Leave);
            // 
            // cboPlaceByMode
            // 
            this.cboPlaceByMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboPlaceByMode.Items.AddRange(new object[] {
            "Count",
            "Spacing"});
            this.cboPlaceByMode.Location = new System.Drawing.Point(68, 76);
            this.cboPlaceByMode.Name = "cboPlaceByMode";
            this.cboPlaceByMode.Size = new System.Drawing.Size(100, 21);
            this.cboPlaceByMode.Sorted = true;
            this.cboPlaceByMode.TabIndex = 10;
            this.cboPlaceByMode.SelectedIndexChanged += new System.EventHandler(this.cboPlaceByMode_SelectedIndexChanged);
            this.cboPlaceByMode.Enter += new System.EventHandler(this.cboPlaceByMode_Enter);
            // 
            // label10
            // 
            this.label10.Location = new System.Drawing.Point(8, 124);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(56, 16);
            this.label10.TabIndex = 13;
            this.label10.Text = "Side";
            this.label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // radioButtonRight
            // 
            this.radioButtonRight.Location = new System.Drawing.Point(133, 124);
            this.radioButtonRight.Name = "radioButtonRight";
            this.radioButtonRight.Size = new System.Drawing.Size(60, 20);
            this.radioButtonRight.TabIndex = 13;
            this.radioButtonRight.Text = "Right";
            this.radioButtonRight.Enter += new System.EventHandler(this.radioButtonRight_Enter);
            this.radioButtonRight.CheckedChanged += new System.EventHandler(this.radioButtonRight_CheckedChanged);
            // 
            // radioButtonLeft
            // 
            this.radioButtonLeft.Checked = true;
            this.radioButtonLeft.Location = new System.Drawing.Point(68, 124);
            this.radioButtonLeft.Name = "radioButtonLeft";
            this.radioButtonLeft.Size = new System.Drawing.Size(64, 20);
            this.radioButtonLeft.TabIndex = 12;
            this.radioButtonLeft.TabStop = true;
            this.radioButtonLeft.Text = "Left";
            this.radioButtonLeft.Enter += new System.EventHandler(this.radioButtonLeft_Enter);
            this.radioButtonLeft.CheckedChanged += new System.EventHandler(this.radioButtonLeft_CheckedChanged);
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new System.Drawing.Point(172, 4);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(116, 116);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 10;
            this.pictureBox1.TabStop = false;
            // 
            // txtValue
            // 
            this.txtValue.Location = new System.Drawing.Point(68, 100);
            this.txtValue.Name = "txtValue";
            this.txtValue.Size = new System.Drawing.Size(100, 20);
            this.txtValue.TabIndex = 11;
            this.txtValue.Text = "0.00";
            this.txtValue.TextChanged += new System.EventHandler(this.txtValue_TextChanged);
            this.txtValue.Enter += new System.EventHandler(this.txtValue_Enter);
            // 
            // txtEnd
            // 
            this.txtEnd.Location = new System.Drawing.Point(68, 52);
            this.txtEnd.Name = "txtEnd";
            this.txtEnd.Size = new System.Drawing.Size(100, 20);
            this.txtEnd.TabIndex = 9;
            this.txtEnd.Text = "0.00";
            this.txtEnd.TextChanged += new System.EventHandler(this.txtEnd_TextChanged);
            this.txtEnd.Enter += new System.EventHandler(this.txtEnd_Enter);
            // 
            // txtStart
            // 
            this.txtStart.Location = new System.Drawing.Point(68, 28);
            this.txtStart.Name = "txtStart";
            this.txtStart.Size = new System.Drawing.Size(100, 20);
            this.txtStart.TabIndex = 8;
            this.txtStart.Text = "0.00";
            this.txtStart.TextChanged += new System.EventHandler(this.txtStart_TextChanged);
            this.txtStart.Enter += new System.EventHandler(this.txtStart_Enter);
            // 
            // txtOffset
            // 
            this.txtOffset.Location = new System.Drawing.Point(68, 4);
            this.txtOffset.Name = "txtOffset";
            this.txtOffset.Size = new System.Drawing.Size(100, 20);
            this.txtOffset.TabIndex = 7;
            this.txtOffset.Text = "0.00";
            this.txtOffset.TextChanged += new System.EventHandler(this.txtOffset_TextChanged);
            this.txtOffset.Leave += new System.EventHandler(this.txtOffset_Leave);
            this.txtOffset.Enter += new System.EventHandler(this.txtOffset_Enter);
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(8, 98);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(56, 20);
            this.label8.TabIndex = 4;
            this.label8.Text = "Value";
            this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(8, 77);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(56, 20);
            this.label7.TabIndex = 3;
            this.label7.Text = "Place by";
            this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(8, 54);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(56, 21);
            this.label6.TabIndex = 2;
            this.label6.Text = "End";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(8, 31);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(56, 21);
            this.label5.TabIndex = 1;
            this.label5.Text = "Start";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(8, 7);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(56, 21);
            this.label4.TabIndex = 0;
            this.label4.Text = "Offset";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // panelInsideElementSettings
            // 
            this.panelInsideElementSettings.Controls.Add(this.txtRowSpacing);
            this.panelInsideElementSettings.Controls.Add(this.txtColumnSpacing);
            this.panelInsideElementSettings.Controls.Add(this.label12);
            this.panelInsideElementSettings.Controls.Add(this.label11);
            this.panelInsideElementSettings.Location = new System.Drawing.Point(0, 260);
            this.panelInsideElementSettings.Name = "panelInsideElementSettings";
            this.panelInsideElementSettings.Size = new System.Drawing.Size(292, 56);
            this.panelInsideElementSettings.TabIndex = 6;
            // 
            // txtRowSpacing
            // 
            this.txtRowSpacing.Location = new System.Drawing.Point(68, 28);
            this.txtRowSpacing.Name = "txtRowSpacing";
            this.txtRowSpacing.Size = new System.Drawing.Size(100, 20);
            this.txtRowSpacing.TabIndex = 3;
            this.txtRowSpacing.Text = "0.00";
            this.txtRowSpacing.TextChanged += new System.EventHandler(this.txtRowSpacing_TextChanged);
            // 
            // txtColumnSpacing
            // 
            this.txtColumnSpacing.Location = new System.Drawing.Point(68, 4);
            this.txtColumnSpacing.Name = "txtColumnSpacing";
            this.txtColumnSpacing.Size = new System.Drawing.Size(100, 20);
            this.txtColumnSpacing.TabIndex = 2;
            this.txtColumnSpacing.Text = "0.00";
            this.txtColumnSpacing.TextChanged += new System.EventHandler(this.txtColumnSpacing_TextChanged);
            // 
            // label12
            // 
            this.label12.Location = new System.Drawing.Point(8, 30);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(56, 20);
            this.label12.TabIndex = 1;
            this.label12.Text = "Row";
            this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label11
            // 
            this.label11.Location = new System.Drawing.Point(8, 6);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(56, 20);
            this.label11.TabIndex = 0;
            this.label11.Text = "Column";
            this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // PlaceCell
            // 
            this.Controls.Add(this.panelInsideElementSettings);
            this.Controls.Add(this.panelAlongElementSettings);
            this.Controls.Add(this.panelHeader);
            this.Name = "PlaceCell";
            this.Size = new System.Drawing.Size(292, 616);
            this.Load += new System.EventHandler(this.PlaceCell_Load);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.PlaceCell_Paint);
            this.panelHeader.ResumeLayout(false);
            this.panelHeader.PerformLayout();
            this.panelAlongElementSettings.ResumeLayout(false);
            this.panelAlongElementSettings.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.panelInsideElementSettings.ResumeLayout(false);
            this.panelInsideElementSettings.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

        #region --- Methods ---

        /// <summary>
        /// Gets the placement mode of the cell
        /// </summary>
        /// <returns></returns>
        internal string GetMode()
        {
            return this.cboMode.Text;
        }

        /// <summary>
        /// Gets the scale as text
        /// </summary>
        /// <returns></returns>
        internal string GetScale()
        {
            return this.txtScale.Text;
        }

        /// <summary>
        /// Gets the angle as text
        /// </summary>
        /// <returns></returns>
        internal string GetRotation()
        {
            // The angle box holds degrees and the result is in radians: "90" gives about 1.5708,
            // and text that does not parse gives "0".
            return this.ConvertDegToRadians(this.txtRotation.Text).ToString();
        }

        /// <summary>
        /// Gets the offset as text
        /// </summary>
        /// <returns></returns>
        internal string GetOffset()
        {
            double result;
            // Parses with NumberStyles.Any and a null provider, which means the current culture;
            // text that does not parse counts as 0.
            if (false == double.TryParse(this.txtOffset.Text, System.Globalization.NumberStyles.Any, null, out result))
            {
                result = 0;
            }

            // Left is encoded as a negative offset: "2.5" gives "-2.5" with Left checked and "2.5"
            // with Right.
            if (this.radioButtonLeft.Checked)
            {
                result = -1 * result;
            }

            return result.ToString();
        }

        /// <summary>
        /// Gets the start as text
        /// </summary>
        /// <returns></returns>
        internal string GetStart()
        {
            // Returned unvalidated, unlike the angle and offset; the caller must parse it.
            return txtStart.Text;
        }

        /// <summary>
        /// Gets the end as text
        /// </summary>
        /// <returns></returns>
        internal string GetEnd()
        {
            return this.txtEnd.Text;
        }

        /// <summary>
        /// Gets the spacing as text
        /// </summary>
        /// <returns></returns>
        internal string GetSpacing()
        {
            string returnValue;
            // Count and Spacing share the one Value box, so the mode that is not selected reports
            // zero. For example, Place by Spacing with Value "3" makes GetSpacing return "3" and
            // GetCount return "0".
            if (this.cboPlaceByMode.Text == "Spacing")
            {
                returnValue = this.txtValue.Text;
            }
            else
            {
                returnValue = "0.0";
            }
            return returnValue;
        }

        /// <summary>
        /// Gets the count as text
        /// </summary>
        /// <returns></returns>
        internal string GetCount()
        {
            string returnValue;
            // Mirrors GetSpacing: with Place by Count and Value "5", this returns "5" while
            // GetSpacing returns "0.0".
            if (this.cboPlaceByMode.Text == "Count")
            {
                returnValue = this.txtValue.Text;
            }
            else
            {
                returnValue = "0";
            }
            return returnValue;
        }

        /// <summary>
        /// Gets the cell library
        /// </summary>
        /// <returns></returns>
        internal string GetCellLibrary()
        {
            return this.CellLibrary;
        }

        /// <summary>
        /// Gets the cell name
        /// </summary>
        /// <returns></returns>
        internal string GetCellName()
        {
            return this.CellName;
        }

        /// <summary>
        /// Gets the column spacing as text
        /// </summary>
        /// <returns></returns>
        internal string GetColumnSpacing()
        {
            return this.txtColumnSpacing.Text;
        }

        /// <summary>
        /// Gets the row spacing as text
        /// </summary>
        /// <returns></returns>
        internal string GetRowSpacing()
        {
            return this.txtRowSpacing.Text;
        }

        /// <summary>
        /// Sets the active cell
        /// </summary>
        /// <param name="cell_library"></param>
        /// <param name="cell_name"></param>
        internal void SetActiveCell(string cell_library, string cell_name)
        {
            this.CellLibrary = cell_library;
            this.CellName = cell_name;
            // The box shows the two parts joined by " :: ", so library "Lib" and cell "Tree"
            // appear as "Lib :: Tree".
            this.txtActiveCell.Text = this.CellLibrary + " :: " + this.CellName;
        }
        /// <summary>
        /// Converts a degree string by multiplying by π/180, so "180" gives about 3.14159; text
        /// that fails TryParse gives 0.
        /// </summary>
        private double ConvertDegToRadians(string degrees_text)
        {
            double value = 0;
            double result = 0;
            if (false == double.TryParse(degrees_text, System.Globalization.NumberStyles.Any, null, out value))
            {
                value = 0;
                result = 0;
            }
            else
            {
                value = double.Parse(degrees_text);
                result = (value * (Math.PI / 180));
            }
            return result;
        }
        #endregion

        #region --- Event Handlers ---
        /// <summary>
        /// Switches which settings panel is visible by resizing the control so that panels below
        /// its height are cut off, then calls the parent's InitiateCommand whatever the mode.
        /// </summary>
        private void cboMode_SelectedIndexChanged(object sender, EventArgs e)
        {
            // show/hide controls and refresh ------------  
            if (this.cboMode.Text == "Single")
            {
                // Single keeps only the header (292x108), which hides both lower panels.
                this.Size = this.panelHeader.Size;
                ((ToolSettingsForm)this.ParentForm).ResizePlaceCell();
            }
            else if (this.cboMode.Text == "Along Element")
            {
                // Along Element moves the fill-shape panel below the visible area and sets the
                // height to 108+146=254.
                this.panelInsideElementSettings.Top = this.panelHeader.Height + this.panelAlongElementSettings.Height;
                this.panelAlongElementSettings.Top = this.panelHeader.Height;
                this.Height = this.panelHeader.Height + this.panelAlongElementSettings.Height;
                this.Width = this.panelHeader.Width;
                ((ToolSettingsForm)this.ParentForm).ResizePlaceCell();
            }
            else if (this.cboMode.Text == "Fill Shape")
            {
                // Fill Shape swaps the two panels: fill-shape settings sit under the header and
                // the height becomes 108+56=164.
                this.panelAlongElementSettings.Top = this.panelHeader.Height + this.panelInsideElementSettings.Height;
                this.panelInsideElementSettings.Top = this.panelHeader.Height;
                this.Height = this.panelHeader.Height + this.panelInsideElementSettings.Height;
                this.Width = this.panelHeader.Width;
                ((ToolSettingsForm)this.ParentForm).ResizePlaceCell();
            }
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
        }

        private void PlaceCell_Load(object sender, EventArgs e)
        {
            // populate controls ------------
            this.cboMode.Text = "Single";
            // On a DropDownList combo, setting Text selects the matching item, which raises
            // SelectedIndexChanged; loading therefore runs the Single layout and initiates the
            // command, so ParentForm must already be set.
            this.cboPlaceByMode.Text = "Count";
        }

        /// <summary>
        /// Scale and angle have no preview image, so a change here only re-initiates the command.
        /// </summary>
        private void txtScale_TextChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
        }

        private void txtRotation_TextChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
        }

        /// <summary>
        /// Start, End, Value and side changes also refresh the preview, because SetImage keys on
        /// whichever of these controls has focus.
        /// </summary>
        private void txtStart_TextChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
            this.SetImage();
        }

        private void txtEnd_TextChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
            this.SetImage();
        }

        private void cboPlaceByMode_SelectedIndexChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
            // Focus is set before SetImage so that the combo's Focused check matches and the Count
            // or Spacing image is chosen.
            this.cboPlaceByMode.Focus();
            this.SetImage();
        }

        private void txtValue_TextChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
            this.SetImage();
        }

        /// <summary>
        /// When the side changes, both radio buttons raise CheckedChanged, so the command and the
        /// image update run twice.
        /// </summary>
        private void radioButtonLeft_CheckedChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
            this.SetImage();
        }

        private void radioButtonRight_CheckedChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
            this.SetImage();
        }

        /// <summary>
        /// Loads the named embedded resource into the picture box and disposes the previous image
        /// only after it has been replaced, so the box never shows a disposed image.
        /// </summary>
        private void UpdatePictureBoxImage(string image_name)
        {
            System.Drawing.Image oldImage = this.pictureBox1.Image;
            this.pictureBox1.Image = System.Drawing.Image.FromStream(this.loadedAssembly.GetManifestResourceStream(image_name));
            if (oldImage != null)
            {
                oldImage.Dispose();
            }
            // Refresh forces the repaint right away instead of waiting for the queued
            // invalidation.
            this.pictureBox1.Invalidate();
            this.pictureBox1.Refresh();
        }

        /// <summary>
        /// Picks the preview by checking focus in a fixed order: Start, End, Offset, place-by
        /// combo, Value, Left, Right. Any other case, such as focus on Mode, Scale or Angle, or
        /// nothing focused, shows the general along-element image.
        /// </summary>
        private void SetImage()
        {
            if (this.txtStart.Focused == true)
            {
                this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_Start.jpg");
            }
            else if (this.txtEnd.Focused == true)
            {
                this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_End.jpg");
            }
            else if (this.txtOffset.Focused == true)
            {
                this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_Offset.jpg");
            }
            else if (this.cboPlaceByMode.Focused == true)
            {
                // The combo and the Value box share one rule: the image follows the Count or
                // Spacing choice, and the general image is used while nothing is selected (empty
                // text).
                if (this.cboPlaceByMode.Text == "Count")
                {
                    this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_Count.jpg");
                }
                else if (this.cboPlaceByMode.Text == "Spacing")
                {
                    this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_Spacing.jpg");
                }
                else
                {
                    this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement.jpg");
                }
            }
            else if (this.txtValue.Focused == true)
            {
                if (this.cboPlaceByMode.Text == "Count")
                {
                    this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_Count.jpg");
                }
                else if (this.cboPlaceByMode.Text == "Spacing")
                {
                    this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_Spacing.jpg");
                }
                else
                {
                    this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement.jpg");
                }
            }
            else if (this.radioButtonLeft.Focused == true)
            {
                this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_Left.jpg");
            }
            else if (this.radioButtonRight.Focused == true)
            {
                this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement_Right.jpg");
            }
            else
            {
                this.UpdatePictureBoxImage("Peltelin.Landscape.Embedded.Images.PlaceAlongElement.jpg");
            }
        }

        private void PlaceCell_Paint(object sender, PaintEventArgs e)
        {
            // Each repaint of this control reloads an image from the assembly resources through
            // SetImage.
            this.SetImage();
        }

        private void panelAlongElementSettings_Leave(object sender, EventArgs e)
        {
            // Once focus has left the along-element panel, none of its controls reports Focused,
            // so SetImage falls through to the general image.
            this.SetImage();
        }

        private void txtOffset_Enter(object sender, EventArgs e)
        {
            // Enter can fire before the control reports Focused, so Focus is called first to make
            // SetImage's checks see it; the other Enter handlers below follow the same pattern.
            this.txtOffset.Focus();
            this.SetImage();
        }

        private void txtOffset_TextChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
            this.SetImage();
        }

        private void txtOffset_Leave(object sender, EventArgs e)
        {

        }

        private void txtStart_Enter(object sender, EventArgs e)
        {
            this.txtStart.Focus();
            this.SetImage();
        }

        private void txtEnd_Enter(object sender, EventArgs e)
        {
            this.txtEnd.Focus();
            this.SetImage();
        }

        private void cboPlaceBy_Enter(object sender, EventArgs e)
        {
            this.cboPlaceByMode.Focus();
            this.SetImage();
        }

        private void cboMode_Enter(object sender, EventArgs e)
        {
            // Mode, Scale and Angle are not among SetImage's checks, so entering them shows the
            // general image.
            this.cboMode.Focus();
            this.SetImage();
        }

        private void txtScale_Enter(object sender, EventArgs e)
        {
            this.txtScale.Focus();
            this.SetImage();
        }

        private void txtRotation_Enter(object sender, EventArgs e)
        {
            this.txtRotation.Focus();
            this.SetImage();
        }

        private void radioButtonLeft_Enter(object sender, EventArgs e)
        {
            this.radioButtonLeft.Focus();
            this.SetImage();
        }

        private void radioButtonRight_Enter(object sender, EventArgs e)
        {
            this.radioButtonRight.Focus();
            this.SetImage();
        }

        private void cboPlaceByMode_Enter(object sender, EventArgs e)
        {
            this.cboPlaceByMode.Focus();
            this.SetImage();
        }

        private void txtValue_Enter(object sender, EventArgs e)
        {
            this.txtValue.Focus();
            this.SetImage();
        }

        /// <summary>
        /// Column and row spacing apply only to Fill Shape and have no preview image, so a change
        /// only re-initiates the command.
        /// </summary>
        private void txtColumnSpacing_TextChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
        }

        private void txtRowSpacing_TextChanged(object sender, EventArgs e)
        {
            ((ToolSettingsForm)this.ParentForm).InitiateCommand("PLACE_CELL");
        }

        #endregion
    }
}
