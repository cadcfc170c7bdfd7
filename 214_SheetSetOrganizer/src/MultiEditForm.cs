/*
 * Lets the user pick which fields to overwrite, then writes one set of values into every selected
 * sheet record. The selected records arrive through the constructor. On load, the form disables
 * all inputs and fills the county and component lists. It lists the main form's sheet-grid columns
 * as checkable items, and builds blank rows for custom properties from the first record's property
 * names. Checking an item in the list enables the control whose Tag equals that item's text, so a
 * field's Enabled state decides whether Apply copies it. Apply writes every enabled field and
 * every ticked custom property to every record, marks each record for saving, and enables the main
 * form's save commands.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Civil3D.Connector;

namespace SheetSetOrganizer
{
    /// <summary>
    /// The link from list item to input control is a plain string match: a list item's text is a
    /// main-grid column name, and it must equal the Tag set on a control in one of the two group
    /// boxes. A column with no matching Tag shows up in the list but changes nothing.
    /// </summary>
    public class MultiEditForm : System.Windows.Forms.Form
    {
        #region Variables

        /// <summary>
        /// Holds two pages, the field editor and the custom-property grid; its Selecting handler
        /// can block the second page.
        /// </summary>
        private System.Windows.Forms.TabControl tabEditControlLayout;
        private System.Windows.Forms.TabPage tabEditSheet;
        private System.Windows.Forms.TextBox txtDrawingCheckedBy;
        private System.Windows.Forms.Label lblDrawingCheckedBy;
        private System.Windows.Forms.TextBox txtStructProjectName;
        private System.Windows.Forms.TextBox txtDrawnBy;
        private System.Windows.Forms.TextBox txtDesignedBy;
        private System.Windows.Forms.TextBox txtDesignCheckedBy;
        private System.Windows.Forms.Label lblStructProjectName;
        private System.Windows.Forms.Label lblDrawnBy;
        private System.Windows.Forms.Label lblDesignedBy;
        private System.Windows.Forms.Label lblDesignCheckedBy;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.CheckBox chkBoxAllowPlot;
        private System.Windows.Forms.Label lblFPID3;
        private System.Windows.Forms.TextBox txtSignature;
        private System.Windows.Forms.Label lbleSignature;
        private System.Windows.Forms.Label lblSheetTitle;
        private System.Windows.Forms.Label lblProjectDesc;
        private System.Windows.Forms.TextBox txtSheetDescription;
        private System.Windows.Forms.TextBox txtProjectDescription;
        private System.Windows.Forms.Label lblSheetDescription;
        private System.Windows.Forms.Label lblCounty2;
        private System.Windows.Forms.Label lblFPID1;
        private System.Windows.Forms.Label lblCounty1;
        private System.Windows.Forms.Label lblSheetComponent;
        private System.Windows.Forms.TextBox txtSheetName;
        private System.Windows.Forms.TextBox txtSheetTitle;
        private System.Windows.Forms.Label lblFPID2;
        private System.Windows.Forms.TextBox txtRoadNumber;
        private System.Windows.Forms.TextBox txtFPID1;
        private System.Windows.Forms.Label lblCounty3;
        private System.Windows.Forms.Label lblSheetName;
        private System.Windows.Forms.TextBox txtFPID3;
        private System.Windows.Forms.TextBox txtFPID2;
        private System.Windows.Forms.Label lblRoadNumber;
        private System.Windows.Forms.Label label2;
        /// <summary>
        /// Checkbox list of main-grid column names; each ItemCheck toggles the matching input
        /// control.
        /// </summary>
        private System.Windows.Forms.ListView dgListView;
        private System.Windows.Forms.Label lblSelectedSheets;
        private System.Windows.Forms.GroupBox groupBoxProjectInfo;
        private System.Windows.Forms.GroupBox groupBoxSheetInfo;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Items come from the default sheet components at load; the Tag "ComponentName" ties this
        /// box to the list item of the same text.
        /// </summary>
        private System.Windows.Forms.ComboBox comboBoxComponents;
        private System.Windows.Forms.ComboBox comboBoxCounties3;
        private System.Windows.Forms.ComboBox comboBoxCounties2;
        private System.Windows.Forms.ComboBox comboBoxCounties1;
        private System.Windows.Forms.TabPage tabCustomProperties;
        /// <summary>
        /// Bound to the staged custom-property list in tempSheetData; column 0 is the designer's
        /// Edit checkbox and the bound columns follow it.
        /// </summary>
        private System.Windows.Forms.DataGridView dataGridViewCustomProperties;
        /// <summary>
        /// Its checked state is tracked through each cell's Tag string ("Checked"/"Unchecked"), and
        /// that Tag, not the cell value, is what Apply reads.
        /// </summary>
        private System.Windows.Forms.DataGridViewCheckBoxColumn ColumnChecked;
        /// <summary>
        /// Stays empty unless at least one selected sheet is marked obsolete.
        /// </summary>
        private System.Windows.Forms.Label lblObsolete;
        /// <summary>
        /// Holds the rectangles drawn around the project-information inputs; their colour shows
        /// whether each input is active (green) or inactive (ControlLight).
        /// </summary>
        private Microsoft.VisualBasic.PowerPacks.ShapeContainer shapeContainer1;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtProjectDescriptionBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape comboBoxCounties1Border;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtFPID3Border;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtFPID2Border;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtFPID1Border;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape comboBoxCounties3Border;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape comboBoxCounties2Border;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtStructProjectNameBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtRoadNumberBorder;
        /// <summary>
        /// Holds the matching rectangles for the sheet-information inputs.
        /// </summary>
        private Microsoft.VisualBasic.PowerPacks.ShapeContainer shapeContainer2;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtSheetNameBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtSheetTitleBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtSheetDescriptionBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape chkBoxAllowPlottingBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape comboBoxComponentsBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtDesignedByBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtDesignCheckedByBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtSignatureBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtDrawnByBorder;
        private Microsoft.VisualBasic.PowerPacks.RectangleShape txtDrawingCheckedByBorder;

        /// <summary>
        /// Replaced in the constructor by the caller's list, so Apply changes the records the
        /// caller holds.
        /// </summary>
        private List<ECSO_SheetData> selectedRowSheetDataList = new List<ECSO_SheetData>();
        /// <summary>
        /// Staging record: its custom-property list is the grid's data source and holds the values
        /// typed in, with one entry per property name taken from the first selected sheet.
        /// </summary>
        private ECSO_SheetData tempSheetData = new ECSO_SheetData();

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #endregion

        #region Constructor 

        /// <summary>
        /// Takes the records to edit; Load reads this list, and
        /// PopulateCustomPropertiesDataGridView needs it to hold at least one record.
        /// </summary>
        public MultiEditForm(List<ECSO_SheetData> selectedRowSheetDataListIn)
        {
            // Builds the controls first; the list is only used later, when Load fires.
            InitializeComponent();
            // Keeps the reference itself rather than copying the records.
            selectedRowSheetDataList = selectedRowSheetDataListIn;
        }

        #endregion

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only the designer-created components container is released here; the rest follows
            // through the base Form.
            if (disposing && components != null)
            {
                // Frees components registered with the container, such as any designer-created
                // resources.
                components.Dispose();
            }
            // Lets the base Form dispose its child controls and window handle.
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MultiEditForm));
            this.tabEditControlLayout = new System.Windows.Forms.TabControl();
            this.tabEditSheet = new System.Windows.Forms.TabPage();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBoxSheetInfo = new System.Windows.Forms.GroupBox();
            this.comboBoxComponents = new System.Windows.Forms.ComboBox();
            this.txtSheetTitle = new System.Windows.Forms.TextBox();
            this.lblSheetName = new System.Windows.Forms.Label();
            this.txtSheetName = new System.Windows.Forms.TextBox();
            this.lblSheetDescription = new System.Windows.Forms.Label();
            this.lblDrawingCheckedBy = new System.Windows.Forms.Label();
            this.txtDrawingCheckedBy = new System.Windows.Forms.TextBox();
            this.txtSheetDescription = new System.Windows.Forms.TextBox();
            this.lblSheetTitle = new System.Windows.Forms.Label();
            this.lblDrawnBy = new System.Windows.Forms.Label();
            this.txtDrawnBy = new System.Windows.Forms.TextBox();
            this.txtDesignCheckedBy = new System.Windows.Forms.TextBox();
            this.lblDesignCheckedBy = new System.Windows.Forms.Label();
            this.txtDesignedBy = new System.Windows.Forms.TextBox();
            this.lblSheetComponent = new System.Windows.Forms.Label();
            this.chkBoxAllowPlot = new System.Windows.Forms.CheckBox();
            this.lblDesignedBy = new System.Windows.Forms.Label();
            this.txtSignature = new System.Windows.Forms.TextBox();
            this.lbleSignature = new System.Windows.Forms.Label();
            this.shapeContainer2 = new Microsoft.VisualBasic.PowerPacks.ShapeContainer();
            this.txtSignatureBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtDrawnByBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtDrawingCheckedByBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtDesignedByBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtDesignCheckedByBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtSheetDescriptionBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.chkBoxAllowPlottingBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.comboBoxComponentsBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtSheetNameBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtSheetTitleBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.groupBoxProjectInfo = new System.Windows.Forms.GroupBox();
            this.comboBoxCounties3 = new System.Windows.Forms.ComboBox();
            this.comboBoxCounties2 = new System.Windows.Forms.ComboBox();
            this.comboBoxCounties1 = new System.Windows.Forms.ComboBox();
            this.txtFPID3 = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtFPID2 = new System.Windows.Forms.TextBox();
            this.txtFPID1 = new System.Windows.Forms.TextBox();
            this.lblFPID2 = new System.Windows.Forms.Label();
            this.lblFPID1 = new System.Windows.Forms.Label();
            this.lblFPID3 = new System.Windows.Forms.Label();
            this.txtStructProjectName = new System.Windows.Forms.TextBox();
            this.lblCounty3 = new System.Windows.Forms.Label();
            this.lblCounty1 = new System.Windows.Forms.Label();
            this.lblStructProjectName = new System.Windows.Forms.Label();
            this.lblCounty2 = new System.Windows.Forms.Label();
            this.txtRoadNumber = new System.Windows.Forms.TextBox();
            this.lblRoadNumber = new System.Windows.Forms.Label();
            this.txtProjectDescription = new System.Windows.Forms.TextBox();
            this.lblProjectDesc = new System.Windows.Forms.Label();
            this.shapeContainer1 = new Microsoft.VisualBasic.PowerPacks.ShapeContainer();
            this.txtStructProjectNameBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtRoadNumberBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.comboBoxCounties3Border = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.comboBoxCounties2Border = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.comboBoxCounties1Border = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtFPID3Border = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtFPID2Border = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtFPID1Border = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.txtProjectDescriptionBorder = new Microsoft.VisualBasic.PowerPacks.RectangleShape();
            this.dgListView = new System.Windows.Forms.ListView();
            this.tabCustomProperties = new System.Windows.Forms.TabPage();
            this.dataGridViewCustomProperties = new System.Windows.Forms.DataGridView();
            this.ColumnChecked = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.lblSelectedSheets = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            this.lblObsolete = new System.Windows.Forms.Label();
            this.tabEditControlLayout.SuspendLayout();
            this.tabEditSheet.SuspendLayout();
            this.groupBoxSheetInfo.SuspendLayout();
            this.groupBoxProjectInfo.SuspendLayout();
            this.tabCustomProperties.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewCustomProperties)).BeginInit();
            this.SuspendLayout();
            // 
            // tabEditControlLayout
            // 
            this.tabEditControlLayout.Controls.Add(this.tabEditSheet);
            this.tabEditControlLayout.Controls.Add(this.tabCustomProperties);
            this.tabEditControlLayout.Location = new System.Drawing.Point(12, 12);
            this.tabEditControlLayout.Name = "tabEditControlLayout";
            this.tabEditControlLayout.SelectedIndex = 0;
            this.tabEditControlLayout.Size = new System.Drawing.Size(594, 500);
            this.tabEditControlLayout.TabIndex = 0;
            this.tabEditControlLayout.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tabEditControlLayout_Selecting);
            // 
            // tabEditSheet
            // 
            this.tabEditSheet.Controls.Add(this.label1);
            this.tabEditSheet.Controls.Add(this.groupBoxSheetInfo);
            this.tabEditSheet.Controls.Add(this.groupBoxProjectInfo);
            this.tabEditSheet.Controls.Add(this.dgListView);
            this.tabEditSheet.Location = new System.Drawing.Point(4, 22);
            this.tabEditSheet.Name = "tabEditSheet";
            this.tabEditSheet.Padding = new System.Windows.Forms.Padding(3);
            this.tabEditSheet.Size = new System.Drawing.Size(586, 474);
            this.tabEditSheet.TabIndex = 0;
            this.tabEditSheet.Text = "Multi-Sheet Edit";
            this.tabEditSheet.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(6, 3);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(90, 13);
            this.label1.TabIndex = 83;
            this.label1.Text = "Editable Fields";
            // 
            // groupBoxSheetInfo
            // 
            this.groupBoxSheetInfo.Controls.Add(this.comboBoxComponents);
            this.groupBoxSheetInfo.Controls.Add(this.txtSheetTitle);
            this.groupBoxSheetInfo.Controls.Add(this.lblSheetName);
            this.groupBoxSheetInfo.Controls.Add(this.txtSheetName);
            this.groupBoxSheetInfo.Controls.Add(this.lblSheetDescription);
            this.groupBoxSheetInfo.Controls.Add(this.lblDrawingCheckedBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtDrawingCheckedBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtSheetDescription);
            this.groupBoxSheetInfo.Controls.Add(this.lblSheetTitle);
            this.groupBoxSheetInfo.Controls.Add(this.lblDrawnBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtDrawnBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtDesignCheckedBy);
            this.groupBoxSheetInfo.Controls.Add(this.lblDesignCheckedBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtDesignedBy);
            this.groupBoxSheetInfo.Controls.Add(this.lblSheetComponent);
            this.groupBoxSheetInfo.Controls.Add(this.chkBoxAllowPlot);
            this.groupBoxSheetInfo.Controls.Add(this.lblDesignedBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtSignature);
            this.groupBoxSheetInfo.Controls.Add(this.lbleSignature);
            this.groupBoxSheetInfo.Controls.Add(this.shapeContainer2);
            this.groupBoxSheetInfo.Location = new System.Drawing.Point(162, 229);
            this.groupBoxSheetInfo.Name = "groupBoxSheetInfo";
            this.groupBoxSheetInfo.Size = new System.Drawing.Size(415, 235);
            this.groupBoxSheetInfo.TabIndex = 13;
            this.groupBoxSheetInfo.TabStop = false;
            this.groupBoxSheetInfo.Text = "Sheet Information";
            // 
            // comboBoxComponents
            // 
            this.comboBoxComponents.FormattingEnabled = true;
            this.comboBoxComponents.Location = new System.Drawing.Point(6, 71);
            this.comboBoxComponents.Name = "comboBoxComponents";
            this.comboBoxComponents.Size = new System.Drawing.Size(290, 21);
            this.comboBoxComponents.TabIndex = 14;
            this.comboBoxComponents.Tag = "ComponentName";
            // 
            // txtSheetTitle
            // 
            this.txtSheetTitle.Location = new System.Drawing.Point(6, 32);
            this.txtSheetTitle.Name = "txtSheetTitle";
            this.txtSheetTitle.Size = new System.Drawing.Size(125, 20);
            this.txtSheetTitle.TabIndex = 13;
            this.txtSheetTitle.Tag = "SheetTitle";
            this.txtSheetTitle.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtSheetTitle_KeyPress);
            // 
            // lblSheetName
            // 
            this.lblSheetName.AutoSize = true;
            this.lblSheetName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSheetName.Location = new System.Drawing.Point(134, 16);
            this.lblSheetName.Name = "lblSheetName";
            this.lblSheetName.Size = new System.Drawing.Size(76, 13);
            this.lblSheetName.TabIndex = 47;
            this.lblSheetName.Text = "Sheet Name";
            // 
            // txtSheetName
            // 
            this.txtSheetName.Enabled = false;
            this.txtSheetName.Location = new System.Drawing.Point(137, 32);
            this.txtSheetName.Name = "txtSheetName";
            this.txtSheetName.ReadOnly = true;
            this.txtSheetName.Size = new System.Drawing.Size(271, 20);
            this.txtSheetName.TabIndex = 16;
            this.txtSheetName.Tag = "SheetName";
            // 
            // lblSheetDescription
            // 
            this.lblSheetDescription.AutoSize = true;
            this.lblSheetDescription.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSheetDescription.Location = new System.Drawing.Point(3, 95);
            this.lblSheetDescription.Name = "lblSheetDescription";
            this.lblSheetDescription.Size = new System.Drawing.Size(108, 13);
            this.lblSheetDescription.TabIndex = 40;
            this.lblSheetDescription.Text = "Sheet Description";
            // 
            // lblDrawingCheckedBy
            // 
            this.lblDrawingCheckedBy.AutoSize = true;
            this.lblDrawingCheckedBy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDrawingCheckedBy.Location = new System.Drawing.Point(309, 134);
            this.lblDrawingCheckedBy.Name = "lblDrawingCheckedBy";
            this.lblDrawingCheckedBy.Size = new System.Drawing.Size(101, 13);
            this.lblDrawingCheckedBy.TabIndex = 78;
            this.lblDrawingCheckedBy.Text = "Drw Checked By";
            // 
            // txtDrawingCheckedBy
            // 
            this.txtDrawingCheckedBy.Location = new System.Drawing.Point(312, 150);
            this.txtDrawingCheckedBy.Name = "txtDrawingCheckedBy";
            this.txtDrawingCheckedBy.Size = new System.Drawing.Size(96, 20);
            this.txtDrawingCheckedBy.TabIndex = 20;
            this.txtDrawingCheckedBy.Tag = "DrawingCheckedBy";
            // 
            // txtSheetDescription
            // 
            this.txtSheetDescription.Location = new System.Drawing.Point(6, 111);
            this.txtSheetDescription.Name = "txtSheetDescription";
            this.txtSheetDescription.Size = new System.Drawing.Size(402, 20);
            this.txtSheetDescription.TabIndex = 16;
            this.txtSheetDescription.Tag = "SheetDescription";
            // 
            // lblSheetTitle
            // 
            this.lblSheetTitle.AutoSize = true;
            this.lblSheetTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSheetTitle.Location = new System.Drawing.Point(3, 16);
            this.lblSheetTitle.Name = "lblSheetTitle";
            this.lblSheetTitle.Size = new System.Drawing.Size(69, 13);
            this.lblSheetTitle.TabIndex = 62;
            this.lblSheetTitle.Text = "Sheet Title";
            // 
            // lblDrawnBy
            // 
            this.lblDrawnBy.AutoSize = true;
            this.lblDrawnBy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDrawnBy.Location = new System.Drawing.Point(207, 134);
            this.lblDrawnBy.Name = "lblDrawnBy";
            this.lblDrawnBy.Size = new System.Drawing.Size(61, 13);
            this.lblDrawnBy.TabIndex = 70;
            this.lblDrawnBy.Text = "Drawn By";
            // 
            // txtDrawnBy
            // 
            this.txtDrawnBy.Location = new System.Drawing.Point(210, 150);
            this.txtDrawnBy.Name = "txtDrawnBy";
            this.txtDrawnBy.Size = new System.Drawing.Size(96, 20);
            this.txtDrawnBy.TabIndex = 19;
            this.txtDrawnBy.Tag = "DrawnBy";
            // 
            // txtDesignCheckedBy
            // 
            this.txtDesignCheckedBy.Location = new System.Drawing.Point(108, 150);
            this.txtDesignCheckedBy.Name = "txtDesignCheckedBy";
            this.txtDesignCheckedBy.Size = new System.Drawing.Size(96, 20);
            this.txtDesignCheckedBy.TabIndex = 18;
            this.txtDesignCheckedBy.Tag = "DesignCheckedBy";
            // 
            // lblDesignCheckedBy
            // 
            this.lblDesignCheckedBy.AutoSize = true;
            this.lblDesignCheckedBy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDesignCheckedBy.Location = new System.Drawing.Point(105, 134);
            this.lblDesignCheckedBy.Name = "lblDesignCheckedBy";
            this.lblDesignCheckedBy.Size = new System.Drawing.Size(101, 13);
            this.lblDesignCheckedBy.TabIndex = 68;
            this.lblDesignCheckedBy.Text = "Dsg Checked By";
            // 
            // txtDesignedBy
            // 
            this.txtDesignedBy.Location = new System.Drawing.Point(6, 150);
            this.txtDesignedBy.Name = "txtDesignedBy";
            this.txtDesignedBy.Size = new System.Drawing.Size(96, 20);
            this.txtDesignedBy.TabIndex = 17;
            this.txtDesignedBy.Tag = "DesignedBy";
            // 
            // lblSheetComponent
            // 
            this.lblSheetComponent.AutoSize = true;
            this.lblSheetComponent.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSheetComponent.Location = new System.Drawing.Point(3, 55);
            this.lblSheetComponent.Name = "lblSheetComponent";
            this.lblSheetComponent.Size = new System.Drawing.Size(106, 13);
            this.lblSheetComponent.TabIndex = 56;
            this.lblSheetComponent.Text = "Component Name";
            // 
            // chkBoxAllowPlot
            // 
            this.chkBoxAllowPlot.AutoSize = true;
            this.chkBoxAllowPlot.BackColor = System.Drawing.Color.Transparent;
            this.chkBoxAllowPlot.Enabled = false;
            this.chkBoxAllowPlot.FlatAppearance.BorderColor = System.Drawing.Color.White;
            this.chkBoxAllowPlot.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkBoxAllowPlot.Location = new System.Drawing.Point(302, 73);
            this.chkBoxAllowPlot.Name = "chkBoxAllowPlot";
            this.chkBoxAllowPlot.Size = new System.Drawing.Size(103, 17);
            this.chkBoxAllowPlot.TabIndex = 15;
            this.chkBoxAllowPlot.Tag = "AllowPlotting";
            this.chkBoxAllowPlot.Text = "Allow Plotting";
            this.chkBoxAllowPlot.UseVisualStyleBackColor = false;
            // 
            // lblDesignedBy
            // 
            this.lblDesignedBy.AutoSize = true;
            this.lblDesignedBy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDesignedBy.Location = new System.Drawing.Point(3, 134);
            this.lblDesignedBy.Name = "lblDesignedBy";
            this.lblDesignedBy.Size = new System.Drawing.Size(78, 13);
            this.lblDesignedBy.TabIndex = 69;
            this.lblDesignedBy.Text = "Designed By";
            // 
            // txtSignature
            // 
            this.txtSignature.Location = new System.Drawing.Point(6, 189);
            this.txtSignature.Multiline = true;
            this.txtSignature.Name = "txtSignature";
            this.txtSignature.Size = new System.Drawing.Size(402, 40);
            this.txtSignature.TabIndex = 21;
            this.txtSignature.Tag = "ESignature";
            // 
            // lbleSignature
            // 
            this.lbleSignature.AutoSize = true;
            this.lbleSignature.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbleSignature.Location = new System.Drawing.Point(3, 173);
            this.lbleSignature.Name = "lbleSignature";
            this.lbleSignature.Size = new System.Drawing.Size(68, 13);
            this.lbleSignature.TabIndex = 63;
            this.lbleSignature.Text = "eSignature";
            // 
            // shapeContainer2
            // 
            this.shapeContainer2.Location = new System.Drawing.Point(3, 16);
            this.shapeContainer2.Margin = new System.Windows.Forms.Padding(0);
            this.shapeContainer2.Name = "shapeContainer2";
            this.shapeContainer2.Shapes.AddRange(new Microsoft.VisualBasic.PowerPacks.Shape[] {
            this.txtSignatureBorder,
            this.txtDrawnByBorder,
            this.txtDrawingCheckedByBorder,
            this.txtDesignedByBorder,
            this.txtDesignCheckedByBorder,
            this.txtSheetDescriptionBorder,
            this.chkBoxAllowPlottingBorder,
            this.comboBoxComponentsBorder,
            this.txtSheetNameBorder,
            this.txtSheetTitleBorder});
            this.shapeContainer2.Size = new System.Drawing.Size(409, 216);
            this.shapeContainer2.TabIndex = 79;
            this.shapeContainer2.TabStop = false;
            // 
            // txtSignatureBorder
            // 
            this.txtSignatureBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtSignatureBorder.Location = new System.Drawing.Point(1, 171);
            this.txtSignatureBorder.Name = "txtSignatureBorder";
            this.txtSignatureBorder.Size = new System.Drawing.Size(405, 43);
            // 
            // txtDrawnByBorder
            // 
            this.txtDrawnByBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtDrawnByBorder.Location = new System.Drawing.Point(205, 132);
            this.txtDrawnByBorder.Name = "txtDrawnByBorder";
            this.txtDrawnByBorder.Size = new System.Drawing.Size(99, 23);
            // 
            // txtDrawingCheckedByBorder
            // 
            this.txtDrawingCheckedByBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtDrawingCheckedByBorder.Location = new System.Drawing.Point(307, 132);
            this.txtDrawingCheckedByBorder.Name = "txtDrawingCheckedByBorder";
            this.txtDrawingCheckedByBorder.Size = new System.Drawing.Size(99, 23);
            // 
            // txtDesignedByBorder
            // 
            this.txtDesignedByBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtDesignedByBorder.Location = new System.Drawing.Point(1, 132);
            this.txtDesignedByBorder.Name = "txtDesignedByBorder";
            this.txtDesignedByBorder.Size = new System.Drawing.Size(99, 23);
            // 
            // txtDesignCheckedByBorder
            // 
            this.txtDesignCheckedByBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtDesignCheckedByBorder.Location = new System.Drawing.Point(103, 132);
            this.txtDesignCheckedByBorder.Name = "txtDesignCheckedByBorder";
            this.txtDesignCheckedByBorder.Size = new System.Drawing.Size(99, 23);
            // 
            // txtSheetDescriptionBorder
            // 
            this.txtSheetDescriptionBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtSheetDescriptionBorder.Location = new System.Drawing.Point(1, 93);
            this.txtSheetDescriptionBorder.Name = "txtSheetDescriptionBorder";
            this.txtSheetDescriptionBorder.Size = new System.Drawing.Size(405, 23);
            // 
            // chkBoxAllowPlottingBorder
            // 
            this.chkBoxAllowPlottingBorder.BackColor = System.Drawing.Color.Gray;
            this.chkBoxAllowPlottingBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkBoxAllowPlottingBorder.Location = new System.Drawing.Point(297, 53);
            this.chkBoxAllowPlottingBorder.Name = "chkBoxAllowPlottingBorder";
            this.chkBoxAllowPlottingBorder.Size = new System.Drawing.Size(106, 24);
            // 
            // comboBoxComponentsBorder
            // 
            this.comboBoxComponentsBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.comboBoxComponentsBorder.Location = new System.Drawing.Point(1, 53);
            this.comboBoxComponentsBorder.Name = "comboBoxComponentsBorder";
            this.comboBoxComponentsBorder.Size = new System.Drawing.Size(293, 24);
            // 
            // txtSheetNameBorder
            // 
            this.txtSheetNameBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtSheetNameBorder.Location = new System.Drawing.Point(132, 14);
            this.txtSheetNameBorder.Name = "txtSheetNameBorder";
            this.txtSheetNameBorder.Size = new System.Drawing.Size(274, 23);
            // 
            // txtSheetTitleBorder
            // 
            this.txtSheetTitleBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtSheetTitleBorder.Location = new System.Drawing.Point(1, 14);
            this.txtSheetTitleBorder.Name = "txtSheetTitleBorder";
            this.txtSheetTitleBorder.Size = new System.Drawing.Size(128, 23);
            // 
            // groupBoxProjectInfo
            // 
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxCounties3);
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxCounties2);
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxCounties1);
            this.groupBoxProjectInfo.Controls.Add(this.txtFPID3);
            this.groupBoxProjectInfo.Controls.Add(this.label2);
            this.groupBoxProjectInfo.Controls.Add(this.txtFPID2);
            this.groupBoxProjectInfo.Controls.Add(this.txtFPID1);
            this.groupBoxProjectInfo.Controls.Add(this.lblFPID2);
            this.groupBoxProjectInfo.Controls.Add(this.lblFPID1);
            this.groupBoxProjectInfo.Controls.Add(this.lblFPID3);
            this.groupBoxProjectInfo.Controls.Add(this.txtStructProjectName);
            this.groupBoxProjectInfo.Controls.Add(this.lblCounty3);
            this.groupBoxProjectInfo.Controls.Add(this.lblCounty1);
            this.groupBoxProjectInfo.Controls.Add(this.lblStructProjectName);
            this.groupBoxProjectInfo.Controls.Add(this.lblCounty2);
            this.groupBoxProjectInfo.Controls.Add(this.txtRoadNumber);
            this.groupBoxProjectInfo.Controls.Add(this.lblRoadNumber);
            this.groupBoxProjectInfo.Controls.Add(this.txtProjectDescription);
            this.groupBoxProjectInfo.Controls.Add(this.lblProjectDesc);
            this.groupBoxProjectInfo.Controls.Add(this.shapeContainer1);
            this.groupBoxProjectInfo.Location = new System.Drawing.Point(162, 6);
            this.groupBoxProjectInfo.Name = "groupBoxProjectInfo";
            this.groupBoxProjectInfo.Size = new System.Drawing.Size(415, 217);
            this.groupBoxProjectInfo.TabIndex = 2;
            this.groupBoxProjectInfo.TabStop = false;
            this.groupBoxProjectInfo.Text = "Project Information";
            // 
            // comboBoxCounties3
            // 
            this.comboBoxCounties3.FormattingEnabled = true;
            this.comboBoxCounties3.Location = new System.Drawing.Point(278, 109);
            this.comboBoxCounties3.Name = "comboBoxCounties3";
            this.comboBoxCounties3.Size = new System.Drawing.Size(130, 21);
            this.comboBoxCounties3.TabIndex = 9;
            this.comboBoxCounties3.Tag = "County3";
            // 
            // comboBoxCounties2
            // 
            this.comboBoxCounties2.FormattingEnabled = true;
            this.comboBoxCounties2.Location = new System.Drawing.Point(142, 109);
            this.comboBoxCounties2.Name = "comboBoxCounties2";
            this.comboBoxCounties2.Size = new System.Drawing.Size(130, 21);
            this.comboBoxCounties2.TabIndex = 8;
            this.comboBoxCounties2.Tag = "County2";
            // 
            // comboBoxCounties1
            // 
            this.comboBoxCounties1.FormattingEnabled = true;
            this.comboBoxCounties1.Location = new System.Drawing.Point(6, 109);
            this.comboBoxCounties1.Name = "comboBoxCounties1";
            this.comboBoxCounties1.Size = new System.Drawing.Size(130, 21);
            this.comboBoxCounties1.TabIndex = 7;
            this.comboBoxCounties1.Tag = "County1";
            // 
            // txtFPID3
            // 
            this.txtFPID3.Location = new System.Drawing.Point(278, 70);
            this.txtFPID3.Name = "txtFPID3";
            this.txtFPID3.Size = new System.Drawing.Size(130, 20);
            this.txtFPID3.TabIndex = 6;
            this.txtFPID3.Tag = "FPID3";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(230, 54);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(0, 13);
            this.label2.TabIndex = 54;
            // 
            // txtFPID2
            // 
            this.txtFPID2.Location = new System.Drawing.Point(142, 70);
            this.txtFPID2.Name = "txtFPID2";
            this.txtFPID2.Size = new System.Drawing.Size(130, 20);
            this.txtFPID2.TabIndex = 5;
            this.txtFPID2.Tag = "FPID2";
            // 
            // txtFPID1
            // 
            this.txtFPID1.Location = new System.Drawing.Point(6, 70);
            this.txtFPID1.Name = "txtFPID1";
            this.txtFPID1.Size = new System.Drawing.Size(130, 20);
            this.txtFPID1.TabIndex = 4;
            this.txtFPID1.Tag = "FPID1";
            // 
            // lblFPID2
            // 
            this.lblFPID2.AutoSize = true;
            this.lblFPID2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFPID2.Location = new System.Drawing.Point(139, 54);
            this.lblFPID2.Name = "lblFPID2";
            this.lblFPID2.Size = new System.Drawing.Size(130, 13);
            this.lblFPID2.TabIndex = 46;
            this.lblFPID2.Text = "Financial Project ID 2";
            // 
            // lblFPID1
            // 
            this.lblFPID1.AutoSize = true;
            this.lblFPID1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFPID1.Location = new System.Drawing.Point(3, 54);
            this.lblFPID1.Name = "lblFPID1";
            this.lblFPID1.Size = new System.Drawing.Size(130, 13);
            this.lblFPID1.TabIndex = 38;
            this.lblFPID1.Text = "Financial Project ID 1";
            // 
            // lblFPID3
            // 
            this.lblFPID3.AutoSize = true;
            this.lblFPID3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFPID3.Location = new System.Drawing.Point(275, 54);
            this.lblFPID3.Name = "lblFPID3";
            this.lblFPID3.Size = new System.Drawing.Size(130, 13);
            this.lblFPID3.TabIndex = 65;
            this.lblFPID3.Text = "Financial Project ID 3";
            // 
            // txtStructProjectName
            // 
            this.txtStructProjectName.Location = new System.Drawing.Point(6, 188);
            this.txtStructProjectName.Name = "txtStructProjectName";
            this.txtStructProjectName.Size = new System.Drawing.Size(402, 20);
            this.txtStructProjectName.TabIndex = 12;
            this.txtStructProjectName.Tag = "StructProjectName";
            // 
            // lblCounty3
            // 
            this.lblCounty3.AutoSize = true;
            this.lblCounty3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCounty3.Location = new System.Drawing.Point(275, 93);
            this.lblCounty3.Name = "lblCounty3";
            this.lblCounty3.Size = new System.Drawing.Size(57, 13);
            this.lblCounty3.TabIndex = 52;
            this.lblCounty3.Text = "County 3";
            // 
            // lblCounty1
            // 
            this.lblCounty1.AutoSize = true;
            this.lblCounty1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCounty1.Location = new System.Drawing.Point(3, 93);
            this.lblCounty1.Name = "lblCounty1";
            this.lblCounty1.Size = new System.Drawing.Size(57, 13);
            this.lblCounty1.TabIndex = 44;
            this.lblCounty1.Text = "County 1";
            // 
            // lblStructProjectName
            // 
            this.lblStructProjectName.AutoSize = true;
            this.lblStructProjectName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblStructProjectName.Location = new System.Drawing.Point(3, 172);
            this.lblStructProjectName.Name = "lblStructProjectName";
            this.lblStructProjectName.Size = new System.Drawing.Size(121, 13);
            this.lblStructProjectName.TabIndex = 71;
            this.lblStructProjectName.Text = "Struct Project Name";
            // 
            // lblCounty2
            // 
            this.lblCounty2.AutoSize = true;
            this.lblCounty2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCounty2.Location = new System.Drawing.Point(139, 93);
            this.lblCounty2.Name = "lblCounty2";
            this.lblCounty2.Size = new System.Drawing.Size(57, 13);
            this.lblCounty2.TabIndex = 42;
            this.lblCounty2.Text = "County 2";
            // 
            // txtRoadNumber
            // 
            this.txtRoadNumber.Location = new System.Drawing.Point(6, 149);
            this.txtRoadNumber.MaxLength = 7;
            this.txtRoadNumber.Name = "txtRoadNumber";
            this.txtRoadNumber.Size = new System.Drawing.Size(66, 20);
            this.txtRoadNumber.TabIndex = 10;
            this.txtRoadNumber.Tag = "RoadNumber";
            // 
            // lblRoadNumber
            // 
            this.lblRoadNumber.AutoSize = true;
            this.lblRoadNumber.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblRoadNumber.Location = new System.Drawing.Point(3, 133);
            this.lblRoadNumber.Name = "lblRoadNumber";
            this.lblRoadNumber.Size = new System.Drawing.Size(49, 13);
            this.lblRoadNumber.TabIndex = 48;
            this.lblRoadNumber.Text = "Road #";
            // 
            // txtProjectDescription
            // 
            this.txtProjectDescription.Location = new System.Drawing.Point(6, 31);
            this.txtProjectDescription.Name = "txtProjectDescription";
            this.txtProjectDescription.Size = new System.Drawing.Size(402, 20);
            this.txtProjectDescription.TabIndex = 3;
            this.txtProjectDescription.Tag = "ProjectDescription";
            // 
            // lblProjectDesc
            // 
            this.lblProjectDesc.AutoSize = true;
            this.lblProjectDesc.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblProjectDesc.Location = new System.Drawing.Point(3, 15);
            this.lblProjectDesc.Name = "lblProjectDesc";
            this.lblProjectDesc.Size = new System.Drawing.Size(115, 13);
            this.lblProjectDesc.TabIndex = 59;
            this.lblProjectDesc.Text = "Project Description";
            // 
            // shapeContainer1
            // 
            this.shapeContainer1.Location = new System.Drawing.Point(3, 16);
            this.shapeContainer1.Margin = new System.Windows.Forms.Padding(0);
            this.shapeContainer1.Name = "shapeContainer1";
            this.shapeContainer1.Shapes.AddRange(new Microsoft.VisualBasic.PowerPacks.Shape[] {
            this.txtStructProjectNameBorder,
            this.txtRoadNumberBorder,
            this.comboBoxCounties3Border,
            this.comboBoxCounties2Border,
            this.comboBoxCounties1Border,
            this.txtFPID3Border,
            this.txtFPID2Border,
            this.txtFPID1Border,
            this.txtProjectDescriptionBorder});
            this.shapeContainer1.Size = new System.Drawing.Size(409, 198);
            this.shapeContainer1.TabIndex = 72;
            this.shapeContainer1.TabStop = false;
            // 
            // txtStructProjectNameBorder
            // 
            this.txtStructProjectNameBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtStructProjectNameBorder.Location = new System.Drawing.Point(1, 170);
            this.txtStructProjectNameBorder.Name = "txtStructProjectNameBorder";
            this.txtStructProjectNameBorder.Size = new System.Drawing.Size(405, 23);
            // 
            // txtRoadNumberBorder
            // 
            this.txtRoadNumberBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtRoadNumberBorder.Location = new System.Drawing.Point(1, 131);
            this.txtRoadNumberBorder.Name = "txtRoadNumberBorder";
            this.txtRoadNumberBorder.Size = new System.Drawing.Size(69, 23);
            // 
            // comboBoxCounties3Border
            // 
            this.comboBoxCounties3Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.comboBoxCounties3Border.Location = new System.Drawing.Point(273, 91);
            this.comboBoxCounties3Border.Name = "comboBoxCounties3Border";
            this.comboBoxCounties3Border.Size = new System.Drawing.Size(133, 24);
            // 
            // comboBoxCounties2Border
            // 
            this.comboBoxCounties2Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.comboBoxCounties2Border.Location = new System.Drawing.Point(137, 91);
            this.comboBoxCounties2Border.Name = "comboBoxCounties2Border";
            this.comboBoxCounties2Border.Size = new System.Drawing.Size(133, 24);
            // 
            // comboBoxCounties1Border
            // 
            this.comboBoxCounties1Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.comboBoxCounties1Border.Location = new System.Drawing.Point(1, 91);
            this.comboBoxCounties1Border.Name = "comboBoxCounties1Border";
            this.comboBoxCounties1Border.Size = new System.Drawing.Size(133, 24);
            // 
            // txtFPID3Border
            // 
            this.txtFPID3Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtFPID3Border.Location = new System.Drawing.Point(273, 52);
            this.txtFPID3Border.Name = "txtFPID3Border";
            this.txtFPID3Border.Size = new System.Drawing.Size(133, 23);
            // 
            // txtFPID2Border
            // 
            this.txtFPID2Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtFPID2Border.Location = new System.Drawing.Point(137, 52);
            this.txtFPID2Border.Name = "txtFPID2Border";
            this.txtFPID2Border.Size = new System.Drawing.Size(133, 23);
            // 
            // txtFPID1Border
            // 
            this.txtFPID1Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtFPID1Border.Location = new System.Drawing.Point(1, 52);
            this.txtFPID1Border.Name = "txtFPID1Border";
            this.txtFPID1Border.Size = new System.Drawing.Size(133, 23);
            // 
            // txtProjectDescriptionBorder
            // 
            this.txtProjectDescriptionBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.txtProjectDescriptionBorder.Location = new System.Drawing.Point(1, 13);
            this.txtProjectDescriptionBorder.Name = "txtProjectDescriptionBorder";
            this.txtProjectDescriptionBorder.Size = new System.Drawing.Size(405, 23);
            // 
            // dgListView
            // 
            this.dgListView.CheckBoxes = true;
            this.dgListView.Location = new System.Drawing.Point(6, 19);
            this.dgListView.Name = "dgListView";
            this.dgListView.Size = new System.Drawing.Size(150, 445);
            this.dgListView.TabIndex = 1;
            this.dgListView.UseCompatibleStateImageBehavior = false;
            this.dgListView.View = System.Windows.Forms.View.List;
            this.dgListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.dgListView_ItemCheck);
            // 
            // tabCustomProperties
            // 
            this.tabCustomProperties.Controls.Add(this.dataGridViewCustomProperties);
            this.tabCustomProperties.Location = new System.Drawing.Point(4, 22);
            this.tabCustomProperties.Name = "tabCustomProperties";
            this.tabCustomProperties.Padding = new System.Windows.Forms.Padding(3);
            this.tabCustomProperties.Size = new System.Drawing.Size(586, 474);
            this.tabCustomProperties.TabIndex = 2;
            this.tabCustomProperties.Text = "Custom Properties";
            this.tabCustomProperties.UseVisualStyleBackColor = true;
            // 
            // dataGridViewCustomProperties
            // 
            this.dataGridViewCustomProperties.AllowUserToDeleteRows = false;
            this.dataGridViewCustomProperties.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridViewCustomProperties.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewCustomProperties.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ColumnChecked});
            this.dataGridViewCustomProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewCustomProperties.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dataGridViewCustomProperties.Location = new System.Drawing.Point(3, 3);
            this.dataGridViewCustomProperties.MultiSelect = false;
            this.dataGridViewCustomProperties.Name = "dataGridViewCustomProperties";
            this.dataGridViewCustomProperties.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dataGridViewCustomProperties.Size = new System.Drawing.Size(580, 468);
            this.dataGridViewCustomProperties.StandardTab = true;
            this.dataGridViewCustomProperties.TabIndex = 1;
            this.dataGridViewCustomProperties.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewCustomProperties_CellClick);
            // 
            // ColumnChecked
            // 
            this.ColumnChecked.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader;
            this.ColumnChecked.FalseValue = "true";
            this.ColumnChecked.HeaderText = "Edit";
            this.ColumnChecked.Name = "ColumnChecked";
            this.ColumnChecked.TrueValue = "false";
            this.ColumnChecked.Width = 31;
            // 
            // lblSelectedSheets
            // 
            this.lblSelectedSheets.AutoSize = true;
            this.lblSelectedSheets.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelectedSheets.Location = new System.Drawing.Point(9, 524);
            this.lblSelectedSheets.Name = "lblSelectedSheets";
            this.lblSelectedSheets.Size = new System.Drawing.Size(166, 13);
            this.lblSelectedSheets.TabIndex = 65;
            this.lblSelectedSheets.Text = "Number of Selected Sheets:";
            // 
            // btnCancel
            // 
            this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
            this.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnCancel.Location = new System.Drawing.Point(525, 518);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(80, 25);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnApply
            // 
            this.btnApply.Image = ((System.Drawing.Image)(resources.GetObject("btnApply.Image")));
            this.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnApply.Location = new System.Drawing.Point(439, 518);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(80, 25);
            this.btnApply.TabIndex = 1;
            this.btnApply.Text = "&Apply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // lblObsolete
            // 
            this.lblObsolete.AutoSize = true;
            this.lblObsolete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblObsolete.ForeColor = System.Drawing.Color.Red;
            this.lblObsolete.Location = new System.Drawing.Point(374, 9);
            this.lblObsolete.Name = "lblObsolete";
            this.lblObsolete.Size = new System.Drawing.Size(0, 13);
            this.lblObsolete.TabIndex = 67;
            // 
            // MultiEditForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(617, 551);
            this.Controls.Add(this.lblObsolete);
            this.Controls.Add(this.tabEditControlLayout);
            this.Controls.Add(this.lblSelectedSheets);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnApply);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "MultiEditForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Multiple Sheet Edit";
            this.Load += new System.EventHandler(this.MultiEditForm_Load);
            this.tabEditControlLayout.ResumeLayout(false);
            this.tabEditSheet.ResumeLayout(false);
            this.tabEditSheet.PerformLayout();
            this.groupBoxSheetInfo.ResumeLayout(false);
            this.groupBoxSheetInfo.PerformLayout();
            this.groupBoxProjectInfo.ResumeLayout(false);
            this.groupBoxProjectInfo.PerformLayout();
            this.tabCustomProperties.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewCustomProperties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        #region Helper Methods

        /// <summary>
        /// Initialize form.
        /// </summary>
        private void MultiEditForm_Load(object sender, System.EventArgs e)
        {
            // Runs first so every input starts inactive, and any obsolete sheet in the selection
            // locks the form before anything else is filled.
            DisableFormControls();
            // Fills the three county boxes before any of them can be enabled.
            LoadCounties();
            LoadComponents();
            // Builds the checkable field list from the main grid's columns; which columns appear
            // depends on the signed-sheet check.
            PopulateEditableFieldsListView();
            // Adds one blank revision to the staging record only; the selected sheets' revisions
            // are not touched.
            PopulateRevisionsDataGridView();
            // Reads selectedRowSheetDataList[0], so an empty selection throws an index error here.
            PopulateCustomPropertiesDataGridView();
            // Shows how many records Apply will write to, e.g. 3 selected rows gives "Number of
            // Selected Sheets: 3".
            lblSelectedSheets.Text = "Number of Selected Sheets: " + selectedRowSheetDataList.Count.ToString();
        }

        /// <summary>
        /// Initialize controls to be disabled on form.
        /// </summary>
        private void DisableFormControls()
        {
            //disable the controls/fields while dgListView.CheckBoxes = unchecked
            txtSheetName.Enabled = false;
            // Enabled is the switch Apply reads, so every input starts disabled and nothing is
            // written unless its list item is later checked.
            txtSheetTitle.Enabled = false;
            txtSheetDescription.Enabled = false;
            txtSignature.Enabled = false;
            txtRoadNumber.Enabled = false;
            txtProjectDescription.Enabled = false;
            txtFPID1.Enabled = false;
            txtFPID2.Enabled = false;
            txtFPID3.Enabled = false;
            comboBoxCounties1.Enabled = false;
            comboBoxCounties2.Enabled = false;
            comboBoxCounties3.Enabled = false;
            comboBoxComponents.Enabled = false;
            txtDesignCheckedBy.Enabled = false;
            txtDesignedBy.Enabled = false;
            txtDrawingCheckedBy.Enabled = false;
            txtDrawnBy.Enabled = false;
            txtStructProjectName.Enabled = false;

            //still need to disable text
            txtSheetName.ReadOnly = true;
            // ReadOnly is also set so text boxes reject typing; ItemCheck clears it again when it
            // enables a box.
            txtSheetTitle.ReadOnly = true;
            txtSheetDescription.ReadOnly = true;
            txtSignature.ReadOnly = true;
            txtRoadNumber.ReadOnly = true;
            txtProjectDescription.ReadOnly = true;
            txtFPID1.ReadOnly = true;
            txtFPID2.ReadOnly = true;
            txtFPID3.ReadOnly = true;
            txtDesignCheckedBy.ReadOnly = true;
            txtDesignedBy.ReadOnly = true;
            txtDrawingCheckedBy.ReadOnly = true;
            txtDrawnBy.ReadOnly = true;
            txtStructProjectName.ReadOnly = true;
            // The checkbox starts cleared, so enabling Allow Plotting without ticking it writes
            // false to every sheet.
            chkBoxAllowPlot.Checked = false;
            chkBoxAllowPlot.Enabled = false;
            // One obsolete sheet is enough to disable the whole tab control and the Apply button,
            // leaving only Cancel; the loop does not stop at the first match, but further matches
            // set the same values.
            foreach (ECSO_SheetData sheetData in selectedRowSheetDataList)
            {
                if (sheetData.MarkedAsObsolete)
                {
                    // Disabling the tab control makes every field and the custom-property grid
                    // inactive at once.
                    tabEditControlLayout.Enabled = false;
                    btnApply.Enabled = false;
                    lblObsolete.Text = "Obsolete Sheets";
                }
            }
        }

        /// <summary>
        /// Disable control borders.
        /// </summary>
        private void DisableBorders()
        {
            //disable control borders if disabled
            if(txtProjectDescription.Enabled == false)
            {
                // Checks every control, not just the one just changed, so after any change all
                // inactive inputs show the ControlLight border.
                txtProjectDescriptionBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtFPID1.Enabled == false)
            {
                txtFPID1Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtFPID2.Enabled == false)
            {
                txtFPID2Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtFPID3.Enabled == false)
            {
                txtFPID3Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (comboBoxCounties1.Enabled == false)
            {
                comboBoxCounties1Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (comboBoxCounties2.Enabled == false)
            {
                comboBoxCounties2Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (comboBoxCounties3.Enabled == false)
            {
                comboBoxCounties3Border.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtRoadNumber.Enabled == false)
            {
                txtRoadNumberBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtStructProjectName.Enabled == false)
            {
                txtStructProjectNameBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtSheetTitle.Enabled == false)
            {
                txtSheetTitleBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtSheetName.Enabled == false)
            {
                txtSheetNameBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (comboBoxComponents.Enabled == false)
            {
                comboBoxComponentsBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            // The checkbox border is reset the same way as the text-box borders, even though it
            // was drawn with a grey fill in the designer.
            if (chkBoxAllowPlot.Enabled == false)
            {
                chkBoxAllowPlottingBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtSheetDescription.Enabled == false)
            {
                txtSheetDescriptionBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtDesignedBy.Enabled == false)
            {
                txtDesignedByBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtDesignCheckedBy.Enabled == false)
            {
                txtDesignCheckedByBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtDrawnBy.Enabled == false)
            {
                txtDrawnByBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtDrawingCheckedBy.Enabled == false)
            {
                txtDrawingCheckedByBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }

            if (txtSignature.Enabled == false)
            {
                txtSignatureBorder.BorderColor = System.Drawing.SystemColors.ControlLight;
            }
        }

        /// <summary>
        /// Enable control borders.
        /// </summary>
        private void EnableBorders()
        {
            //enable control borders if enabled
            if (txtProjectDescription.Enabled == true)
            {
                // Like DisableBorders, this walks every control and turns each active one green;
                // the ones that were already green stay green.
                txtProjectDescriptionBorder.BorderColor = System.Drawing.Color.Green;
                // Each Focus call moves focus again, so focus ends on the last active control in
                // this sequence. For example, if FPID1 and Drawn By are both active, focus ends on
                // Drawn By.
                txtProjectDescription.Focus();
            }

            if (txtFPID1.Enabled == true)
            {
                txtFPID1Border.BorderColor = System.Drawing.Color.Green;
                txtFPID1.Focus();
            }

            if (txtFPID2.Enabled == true)
            {
                txtFPID2Border.BorderColor = System.Drawing.Color.Green;
                txtFPID2.Focus();
            }

            if (txtFPID3.Enabled == true)
            {
                txtFPID3Border.BorderColor = System.Drawing.Color.Green;
                txtFPID3.Focus();
            }

            if(comboBoxCounties1.Enabled == true)
            {
                comboBoxCounties1Border.BorderColor = System.Drawing.Color.Green;
                comboBoxCounties1.Focus();
            }

            if (comboBoxCounties2.Enabled == true)
            {
                comboBoxCounties2Border.BorderColor = System.Drawing.Color.Green;
                comboBoxCounties2.Focus();
            }

            if (comboBoxCounties3.Enabled == true)
            {
                comboBoxCounties3Border.BorderColor = System.Drawing.Color.Green;
                comboBoxCounties3.Focus();
            }

            if (txtRoadNumber.Enabled == true)
            {
                txtRoadNumberBorder.BorderColor = System.Drawing.Color.Green;
                txtRoadNumber.Focus();
            }

            if (txtStructProjectName.Enabled == true)
            {
                txtStructProjectNameBorder.BorderColor = System.Drawing.Color.Green;
                txtStructProjectName.Focus();
            }

            if (txtSheetTitle.Enabled == true)
            {
                txtSheetTitleBorder.BorderColor = System.Drawing.Color.Green;
                txtSheetTitle.Focus();
            }

            if (txtSheetName.Enabled == true)
            {
                txtSheetNameBorder.BorderColor = System.Drawing.Color.Green;
                txtSheetName.Focus();
            }

            if (comboBoxComponents.Enabled == true)
            {
                comboBoxComponentsBorder.BorderColor = System.Drawing.Color.Green;
                comboBoxComponents.Focus();
            }

            if (chkBoxAllowPlot.Enabled == true)
            {
                // Only the border changes for the plotting checkbox; focus is not moved here.
                chkBoxAllowPlottingBorder.BorderColor = System.Drawing.Color.Green;
            }

            if (txtSheetDescription.Enabled == true)
            {
                // The sheet description border turns green but focus is not moved here, unlike
                // most other inputs.
                txtSheetDescriptionBorder.BorderColor = System.Drawing.Color.Green;
            }

            if (txtDesignedBy.Enabled == true)
            {
                txtDesignedByBorder.BorderColor = System.Drawing.Color.Green;
                txtDesignedBy.Focus();
            }

            if (txtDesignCheckedBy.Enabled == true)
            {
                txtDesignCheckedByBorder.BorderColor = System.Drawing.Color.Green;
                txtDesignCheckedBy.Focus();
            }

            if (txtDrawnBy.Enabled == true)
            {
                txtDrawnByBorder.BorderColor = System.Drawing.Color.Green;
                txtDrawnBy.Focus();
            }

            if (txtDrawingCheckedBy.Enabled == true)
            {
                txtDrawingCheckedByBorder.BorderColor = System.Drawing.Color.Green;
                txtDrawingCheckedBy.Focus();
            }

            if (txtSignature.Enabled == true)
            {
                txtSignatureBorder.BorderColor = System.Drawing.Color.Green;
                // txtSignature is checked last, so whenever it is active it is the control that
                // keeps focus.
                txtSignature.Focus();
            }
        }

        /// <summary>
        /// Load counties into comboBoxCounties controls.
        /// </summary>
        private void LoadCounties()
        {
            // All three county boxes get the same names in the same order, so any county can be
            // chosen in any slot.
            List<CountyData> countiesList = Counties.GetCounties();

            foreach (CountyData countyData in countiesList)
            {
                // Only the name string is stored, so Apply writes the box's Text, which can also
                // be free text because the box is not a drop-down list.
                comboBoxCounties1.Items.Add(countyData.Name);
                comboBoxCounties2.Items.Add(countyData.Name);
                comboBoxCounties3.Items.Add(countyData.Name);
            }
        }

        /// <summary>
        /// Load components into comboBoxComponents control.
        /// </summary>
        private void LoadComponents()
        {
            // The component choices come from the default sheet component data, not from the
            // components already used on the selected sheets.
            ComponentsXMLData componentsList = Utilities.GetDefaultSheetComponents();

            foreach (ComponentsXMLData.ComponentData componentData in componentsList.ComponentsList)
            {
                // Apply copies the box's Text, so a value typed by the user is written even if it
                // is not in this list.
                comboBoxComponents.Items.Add(componentData.ComponentName);
            }
        }

        /// <summary>
        /// Gets rows from dataGridViewSheets and adds to ListView Control
        /// </summary>
        private void PopulateEditableFieldsListView()
        {
            // The result of the main form's check picks one of two exclusion lists. The first
            // (check false) hides only ordering, file, date, original-value and signed columns.
            // The second (check true) also hides title, name, component, project, county, road and
            // signature columns, so fewer fields can be edited.
            if (!Program.mainForm.CheckSelectedRowsForSignedSheets())
            {
                foreach (DataGridViewColumn dataGridViewColumn in Program.mainForm.dataGridViewSheets.Columns)
                {
                    // The item text is the column name, which ItemCheck compares against the input
                    // controls' Tag strings.
                    ListViewItem lvColumnItem = new ListViewItem(dataGridViewColumn.Name.ToString());
                    lvColumnItem.Checked = false;
                    // Columns not named here are listed. Those without a matching Tag in either
                    // group box still appear but change nothing when checked.
                    if (lvColumnItem.Text != "SheetOrder" &&
                        lvColumnItem.Text != "SheetNumber" &&
                        lvColumnItem.Text != "MarkedAsObsolete" &&
                        lvColumnItem.Text != "DstFilePath" &&
                        lvColumnItem.Text != "OriginalSheetNumber" &&
                        lvColumnItem.Text != "OriginalSheetTitle" &&
                        lvColumnItem.Text != "OriginalSheetName" &&
                        lvColumnItem.Text != "OriginalComponentName" &&
                        lvColumnItem.Text != "DstCreateDate" &&
                        lvColumnItem.Text != "DstModifiedDate" &&
                        lvColumnItem.Text != "DwgCreateDate" &&
                        lvColumnItem.Text != "DwgModifiedDate" &&
                        lvColumnItem.Text != "PlotFileCreateDateStr" &&
                        lvColumnItem.Text != "PlotFileModifiedDateStr" &&
                        lvColumnItem.Text != "PlotFilePath" &&
                        lvColumnItem.Text != "Signed" &&
                        lvColumnItem.Text != "DwgFilePath" &&
                        lvColumnItem.Text != "")
                    {
                        // Items are added unchecked, so every field starts excluded from Apply.
                        dgListView.Items.Add(lvColumnItem);
                    }
                }
            }
            else
            {
                foreach (DataGridViewColumn dataGridViewColumn in Program.mainForm.dataGridViewSheets.Columns)
                {
                    ListViewItem lvColumnItem = new ListViewItem(dataGridViewColumn.Name.ToString());
                    lvColumnItem.Checked = false;
                    // This list has no blank-name entry, so a column with an empty name would be
                    // added in this branch.
                    if (lvColumnItem.Text != "SheetOrder" &&
                        lvColumnItem.Text != "SheetNumber" &&
                        lvColumnItem.Text != "SheetName" &&
                        lvColumnItem.Text != "SheetTitle" &&
                        lvColumnItem.Text != "SheetDescription" &&
                        lvColumnItem.Text != "ComponentName" &&
                        lvColumnItem.Text != "DstFilePath" &&
                        lvColumnItem.Text != "DwgFilePath" &&
                        lvColumnItem.Text != "PlotFilePath" &&
                        lvColumnItem.Text != "AllowPlot" &&
                        lvColumnItem.Text != "Signed" &&
                        lvColumnItem.Text != "FPID1" &&
                        lvColumnItem.Text != "FPID2" &&
                        lvColumnItem.Text != "FPID3" &&
                        lvColumnItem.Text != "County1" &&
                        lvColumnItem.Text != "County2" &&
                        lvColumnItem.Text != "County3" &&
                        lvColumnItem.Text != "RoadNumber" &&
                        lvColumnItem.Text != "ProjectDescription" &&
                        lvColumnItem.Text != "StructProjectName" &&
                        lvColumnItem.Text != "Description" &&
                        lvColumnItem.Text != "ESignature")
                    {
                        dgListView.Items.Add(lvColumnItem);
                    }
                }
            }
        }

        /// <summary>
        /// Populate dataGridViewSheets.Revisions property for temp ECSO_SheetData.
        /// </summary>
        private void PopulateRevisionsDataGridView()
        {
            // A fresh revision record is attached to the staging record only; the loop in Apply
            // does not copy revisions to the sheets.
            ECSO_RevisionData tempRevisionData = new ECSO_RevisionData();
            tempSheetData.RevisionDataList.Add(tempRevisionData);
        }

        /// <summary>
        /// Populate CustomPropertyBagDataList to dataGridViewCustomProperties.
        /// </summary>
        private void PopulateCustomPropertiesDataGridView()
        {
            // Property names come only from the first selected sheet; a property the other sheets
            // lack is skipped for them in Apply, and one only they have is never offered.
            foreach (ECSO_CustomPropertyBagData customPropertyBagData in selectedRowSheetDataList[0].CustomPropertyBagDataList)
            {
                ECSO_CustomPropertyBagData tempCustomPropertyBagData = new ECSO_CustomPropertyBagData();
                tempCustomPropertyBagData.Name = customPropertyBagData.Name;
                // Values start empty, so a ticked row with nothing typed clears that property on
                // every sheet.
                tempCustomPropertyBagData.Value = "";
                tempSheetData.CustomPropertyBagDataList.Add(tempCustomPropertyBagData);

            }
            // Binding adds the record's properties as columns after the designer's Edit column at
            // index 0, which is why the indexes below start at 1.
            dataGridViewCustomProperties.DataSource = tempSheetData.CustomPropertyBagDataList;
            // Columns 1 and 2 start read-only; CellClick unlocks column 2 one row at a time when
            // that row's Edit box is ticked.
            dataGridViewCustomProperties.Columns[1].ReadOnly = true;
            dataGridViewCustomProperties.Columns[2].ReadOnly = true;
            dataGridViewCustomProperties.Columns[2].DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(235, 235, 235);
        }
        #endregion

        #region Events

        /// <summary>
        /// Disable and enable controls and borders depending on dgListView.CheckBoxes status.
        /// </summary>
        private void dgListView_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // ItemCheck fires before the new state is stored, so e.CurrentValue is the old state.
            // Checked here means the item is being cleared, so its control is disabled, and the
            // else branch enables it.
            ListView listView = (ListView)sender;

            ListViewItem item = listView.Items[e.Index];
            string columnText = item.Text;

            // Every control in the project group whose Tag equals the item text is switched;
            // labels and the shape container have no Tag and are skipped.
            foreach (Control control in groupBoxProjectInfo.Controls)
            {
                if (control.Tag != null && control.Tag.ToString() == columnText)
                {
                    // County tags lead to a combo box, which has no ReadOnly to change; every
                    // other tagged control in this group is treated as a text box.
                    if (control.Tag.ToString() == "County1" || control.Tag.ToString() == "County2" || control.Tag.ToString() == "County3")
                    {
                        ComboBox comboBox = (ComboBox)control;

                        if (e.CurrentValue == CheckState.Checked)
                        {
                            comboBox.Enabled = false;
                            // The border pass runs over all controls after each change, so borders
                            // match the current Enabled states.
                            DisableBorders();
                        }

                        else
                        {
                            comboBox.Enabled = true;
                            EnableBorders();
                        }

                    }
                    else
                    {
                        // Text boxes need both Enabled and ReadOnly switched, because
                        // DisableFormControls set both.
                        TextBox textBox = (TextBox)control;

                        if (e.CurrentValue == CheckState.Checked)
                        {
                            textBox.Enabled = false;
                            textBox.ReadOnly = true;
                            DisableBorders();
                        }

                        else
                        {
                            textBox.Enabled = true;
                            textBox.ReadOnly = false;
                            EnableBorders();
                        }
                    }
                }
            }

            // The sheet group is searched as well, since a column name matches in at most one
            // group and the item text alone does not say which.
            foreach (Control control in groupBoxSheetInfo.Controls)
            {
                if (control.Tag != null && control.Tag.ToString() == columnText)
                {
                    // Sheet-group tags split three ways: "AllowPlotting" is the checkbox,
                    // "ComponentName" is the combo box, and any other match is taken as a text
                    // box.
                    if (control.Tag.ToString() == "AllowPlotting")
                    {
                        CheckBox checkBox = (CheckBox)control;
                        if (e.CurrentValue == CheckState.Checked)
                        {
                            checkBox.Enabled = false;
                            DisableBorders();
                        }

                        else
                        {
                            // Enabling the checkbox makes Apply write its Checked state, which is
                            // false unless the user ticks it.
                            checkBox.Enabled = true;
                            EnableBorders();
                        }
                    }
                    else if (control.Tag.ToString() == "ComponentName")
                    {
                        ComboBox comboBox = (ComboBox)control;

                        if (e.CurrentValue == CheckState.Checked)
                        {
                            comboBox.Enabled = false;
                            DisableBorders();
                        }

                        else
                        {
                            comboBox.Enabled = true;
                            EnableBorders();
                        }
                    }
                    else
                    {
                        // Covers title, name, description, signature and the designer/checker
                        // boxes; the read-only sheet name box can be switched on here too if its
                        // column is listed.
                        TextBox textBox = (TextBox)control;

                        if (e.CurrentValue == CheckState.Checked)
                        {
                            textBox.Enabled = false;
                            textBox.ReadOnly = true;
                            DisableBorders();
                        }

                        else
                        {
                            textBox.Enabled = true;
                            textBox.ReadOnly = false;
                            EnableBorders();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Set DataCellChecked DataCell tag to matching tag.
        /// </summary>
        private void dataGridViewCustomProperties_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Header clicks come in with RowIndex -1 and are ignored.
            if (e.RowIndex >= 0)
            {
                // Only the Edit column (index 0) toggles; clicks on other columns do nothing here.
                if (e.ColumnIndex == 0)
                {
                    DataGridView dataGridView = (DataGridView)sender;
                    DataGridViewCell dataGridViewCell = dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex];
                    // A cell never clicked has a null Tag and counts as unchecked, so the first
                    // click ticks it.
                    if (dataGridViewCell.Tag == null || dataGridViewCell.Tag.ToString() == "Unchecked")
                    {
                        // This Tag is what Apply looks for when choosing which properties to copy.
                        dataGridViewCell.Tag = "Checked";
                        dataGridViewCell.Value = true;
                        // Unlocks the value cell in column 2 for this row only, so a value can be
                        // typed in.
                        dataGridView.Rows[e.RowIndex].Cells[2].ReadOnly = false;
                        dataGridView.Rows[e.RowIndex].Cells[2].Style.BackColor = System.Drawing.Color.FromArgb(235, 235, 235);
                    }
                    else
                    {
                        dataGridViewCell.Tag = "Unchecked";
                        dataGridViewCell.Value = false;
                        // Locks the value cell again; the staged value stays in tempSheetData but
                        // is skipped by Apply because the Tag is now "Unchecked".
                        dataGridView.Rows[e.RowIndex].Cells[2].ReadOnly = true;
                        dataGridView.Rows[e.RowIndex].Cells[2].Style.BackColor = System.Drawing.Color.FromArgb(235, 235, 235);
                    }
                }
            }
        }

        /// <summary>
        /// Disable certain characters on the Sheet Title TextBox for the dropdown component.
        /// </summary>
        private void txtSheetTitle_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Blocks these 13 characters one key at a time: < = > ? " ' * , / : ; \ |. For
            // example, typing ':' shows the error and the colon is not inserted.
            if (e.KeyChar == '<' || e.KeyChar == '=' || e.KeyChar == '>' || e.KeyChar == '?' || e.KeyChar == '"' || e.KeyChar == '\'' || e.KeyChar == '*' || e.KeyChar == ',' || e.KeyChar == '/' || e.KeyChar == ':' || e.KeyChar == ';' || e.KeyChar == '\\' || e.KeyChar == '|')
            {
                MessageBox.Show(" Invalid character ' " + e.KeyChar.ToString() + " ' for this field.", "SheetSetOrganizer Character Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // Setting Handled stops the TextBox from taking the character.
                e.Handled = true;
            };
        }

        private void tabEditControlLayout_Selecting(object sender, TabControlCancelEventArgs e)
        {
            // Cancels the switch to the custom-property page while the field list holds four or
            // fewer items, so the user stays on the first page.
            if (e.TabPage == this.tabCustomProperties && dgListView.Items.Count <= 4)
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Apply edits to each ECSO_SheetData in selectedRowSheetDataList.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            // Set inside the loop but read once after it, so the component tree images are
            // refreshed once rather than once per sheet.
            bool componentName_CheckedChanged = false;
            // Commits any value still being typed in the grid into tempSheetData, so the copy
            // below sees it.
            dataGridViewCustomProperties.EndEdit();
            foreach (ECSO_SheetData sheetData in selectedRowSheetDataList)
            {
                // Each block copies a field only when its control is enabled, so unchecked fields
                // keep each sheet's own value.
                if (txtSheetTitle.Enabled == true)
                {
                    sheetData.SheetTitle = txtSheetTitle.Text;
                }
                if (txtSheetDescription.Enabled == true)
                {
                    sheetData.SheetDescription = txtSheetDescription.Text;
                }
                if (txtSignature.Enabled == true)
                {
                    sheetData.ESignature = txtSignature.Text;
                }
                if (txtRoadNumber.Enabled == true)
                {
                    sheetData.RoadNumber = txtRoadNumber.Text;
                }
                if (txtProjectDescription.Enabled == true)
                {
                    sheetData.ProjectDescription = txtProjectDescription.Text;
                }
                if (txtFPID1.Enabled == true)
                {
                    sheetData.FPID1 = txtFPID1.Text;
                }
                if (txtFPID2.Enabled == true)
                {
                    sheetData.FPID2 = txtFPID2.Text;
                }
                if (txtFPID3.Enabled == true)
                {
                    sheetData.FPID3 = txtFPID3.Text;
                }
                if (comboBoxCounties1.Enabled == true)
                {
                    sheetData.County1 = comboBoxCounties1.Text;
                }
                if (comboBoxCounties2.Enabled == true)
                {
                    sheetData.County2 = comboBoxCounties2.Text;
                }
                if (comboBoxCounties3.Enabled == true)
                {
                    sheetData.County3 = comboBoxCounties3.Text;
                }
                if (comboBoxComponents.Enabled == true)
                {
                    // The flag is set whenever the component box is enabled, even if the chosen
                    // text matches what the sheet already had.
                    sheetData.ComponentName = comboBoxComponents.Text;
                    componentName_CheckedChanged = true;
                }
                if (txtDesignCheckedBy.Enabled == true)
                {
                    sheetData.DesignCheckedBy = txtDesignCheckedBy.Text;
                }
                if (txtDesignedBy.Enabled == true)
                {
                    sheetData.DesignedBy = txtDesignedBy.Text;
                }
                if (txtDrawingCheckedBy.Enabled == true)
                {
                    sheetData.DrawingCheckedBy = txtDrawingCheckedBy.Text;
                }
                if (txtDrawnBy.Enabled == true)
                {
                    sheetData.DrawnBy = txtDrawnBy.Text;
                }
                if (txtStructProjectName.Enabled == true)
                {
                    sheetData.StructProjectName = txtStructProjectName.Text;
                }
                if (chkBoxAllowPlot.Enabled == true)
                {
                    // Writes the checkbox state as it is; if the box is enabled but never ticked,
                    // every sheet gets false.
                    sheetData.AllowPlotting = chkBoxAllowPlot.Checked;
                }
                // Matches grid rows to staged properties by index, which relies on the grid being
                // bound to this same list in the same order.
                for (int i = 0; i < tempSheetData.CustomPropertyBagDataList.Count; i++)
                {
                    object editTag = dataGridViewCustomProperties.Rows[i].Cells[0].Tag;
                    // Only rows whose Edit cell Tag reads "Checked" are copied; untouched rows
                    // have a null Tag and are skipped.
                    if (editTag != null && editTag.ToString() == "Checked")
                    {
                        foreach (ECSO_CustomPropertyBagData customPropertyBagData in sheetData.CustomPropertyBagDataList)
                        {
                            // Matching is by property name, so a sheet that lacks the property is
                            // left unchanged, and every entry with that name on the sheet gets the
                            // value.
                            if (customPropertyBagData.Name == tempSheetData.CustomPropertyBagDataList[i].Name)
                            {
                                customPropertyBagData.Value = tempSheetData.CustomPropertyBagDataList[i].Value;
                            }
                        }
                    }
                }

                // Runs for every sheet whether or not the title changed, rebuilding the name from
                // number and title. For example, number "C-3" and title "Plan" give "C-3 Plan".
                sheetData.SheetName = sheetData.SheetNumber + " " + sheetData.SheetTitle;
                // Flags each record so the main form's save can find it; the save commands are
                // enabled below for that.
                sheetData.NeedsSaving = true;
            }
            if (componentName_CheckedChanged)
            {
                // The main form refreshes its component tree images so they match the new
                // component names.
                Program.mainForm.UpdateComponentsTreeViewImages();
            }
            // Edits stay only in memory until the main form's save runs; these two lines let the
            // user start it.
            Program.mainForm.btnSaveChanges.Enabled = true;
            Program.mainForm.saveChangesToolStripMenuItem.Enabled = true;
            // OK tells the caller the records were changed; Cancel below returns without touching
            // any record.
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Cancel edits.
        /// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            // Nothing was written to any record, so closing discards everything typed in the form.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        #endregion
    }
}
