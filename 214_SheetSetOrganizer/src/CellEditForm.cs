/*
 * Provides a small dialog that writes one value into the same field of every row selected in the
 * main form's sheet grid. The constructor reads the label text it is given and picks the editor: a
 * component drop-down, an Allow Plotting check box, one of three county drop-downs, or the plain
 * text box for any other label. btnApply_Click then runs a block for each editor but acts only for
 * the one left visible, writing through each row's bound ECSO_SheetData. It closes the form unless
 * a visible drop-down still shows its placeholder.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Common;
using System.Collections.Generic;
using System.Linq;


namespace SheetSetOrganizer
{
    public class CellEditForm : Form
    {
        private Button btnApply;
        private Button btnCancel;
        private Label labelColumnName;
        private TextBox txtValue;
        /// <summary>
        /// The check box and four drop-downs are created here rather than in InitializeComponent.
        /// Only the constructor branch that uses one adds it to Controls.
        /// </summary>
        private CheckBox checkBoxAllowPlotting = new CheckBox();
        private ComboBox comboBoxComponents = new ComboBox();
        private ComboBox comboBoxCounties1 = new ComboBox();
        private ComboBox comboBoxCounties2 = new ComboBox();
        private ComboBox comboBoxCounties3 = new ComboBox();
        /// <summary>
        /// Both lists are loaded once per form instance while the fields initialize, before the
        /// constructor body runs.
        /// </summary>
        private List<CountyData> counties = Counties.GetCounties();
        private ComponentsXMLData sheetComponents = Utilities.GetDefaultSheetComponents();
        /// <summary>
        /// Set by btnApply_Click when a visible drop-down is still on its placeholder. It keeps the
        /// form open and is reset before the next click.
        /// </summary>
        private bool errorMessage = false;

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// cellColumnLabel must match a checked string exactly, trailing colon included, such as
        /// "County2:". Any other text keeps the text box as the editor, and btnApply_Click later
        /// matches that text against grid column headers.
        /// </summary>
        public CellEditForm(string cellColumnLabel)
        {

            InitializeComponent();
            labelColumnName.Text = cellColumnLabel;

            // If this is specifically for changing component names, show the dropdown list of sheet components instead of the textbox
            if (cellColumnLabel == "Component Name:")
            {
                // Index 0 is a placeholder entry, so real names start at index 1 and
                // btnApply_Click treats SelectedIndex 0 as no choice.
                this.Controls.Add(comboBoxComponents);
                comboBoxComponents.Location = new System.Drawing.Point(12, 31);
                comboBoxComponents.Size = new System.Drawing.Size(320, 20);
                comboBoxComponents.Visible = true;
                comboBoxComponents.Items.Add("--- Select Component ---");
                comboBoxComponents.SelectedIndex = 0;
                comboBoxComponents.DropDownStyle = ComboBoxStyle.DropDownList;

                // Hide extraneous controls
                txtValue.Visible = false;
                // Unused editors are set invisible because btnApply_Click decides what to write
                // solely from the Visible flags. A control never added to Controls would otherwise
                // still report Visible as true.
                comboBoxCounties1.Visible = false;
                comboBoxCounties2.Visible = false;
                comboBoxCounties3.Visible = false;

                // Component names follow the placeholder in the order of
                // sheetComponents.ComponentsList.
                foreach (ComponentsXMLData.ComponentData componentData in sheetComponents.ComponentsList)
                {      
                    comboBoxComponents.Items.Add(componentData.ComponentName);
                }
            }
            else
            {
                this.txtValue.Focus();
                comboBoxComponents.Visible = false;
            }

            // These checks are independent ifs, not an else chain, so each check's else branch
            // also hides its own control for every other label.
            if (cellColumnLabel == "Allow Plotting:")
            {
                // Hide extraneous controls
                txtValue.Visible = false;
                comboBoxComponents.Visible = false;
                comboBoxCounties1.Visible = false;
                comboBoxCounties2.Visible = false;
                comboBoxCounties3.Visible = false;

                // The label is moved right to sit above the check box. The box starts checked, so
                // pressing Apply without a change sets AllowPlotting to true.
                this.Controls.Add(checkBoxAllowPlotting);
                labelColumnName.Location = new System.Drawing.Point(138, 9);
                checkBoxAllowPlotting.Location = new System.Drawing.Point(161, 24);
                checkBoxAllowPlotting.Visible = true;
                checkBoxAllowPlotting.Checked = true;
            }
            else
            {
                this.txtValue.Focus();
                checkBoxAllowPlotting.Visible = false;
            }

            // If this is specifically for changing county1, show the dropdown list of counties instead of the textbox
            if (cellColumnLabel == "County1:")
            {
                this.Controls.Add(comboBoxCounties1);
                comboBoxCounties1.Location = new System.Drawing.Point(12, 31);
                comboBoxCounties1.Size = new System.Drawing.Size(320, 20);
                comboBoxCounties1.Visible = true;
                comboBoxCounties1.Items.Add("--- Select County1 ---");
                comboBoxCounties1.SelectedIndex = 0;
                comboBoxCounties1.DropDownStyle = ComboBoxStyle.DropDownList;

                // Hide extraneous controls
                txtValue.Visible = false;
                comboBoxComponents.Visible = false;
                comboBoxCounties2.Visible = false;
                comboBoxCounties3.Visible = false;

                // Add counties to comboBoxCounties1
                foreach (CountyData countyData in counties)
                {
                    // Names appear in the order Counties.GetCounties returned them; the same list
                    // serves whichever county drop-down is in use.
                    comboBoxCounties1.Items.Add(countyData.Name);
                }
            }
            else
            {
                this.txtValue.Focus();
                comboBoxCounties1.Visible = false;
            }

            // If this is specifically for changing county2, show the dropdown list of counties instead of the textbox
            if (cellColumnLabel == "County2:")
            {
                this.Controls.Add(comboBoxCounties2);
                comboBoxCounties2.Location = new System.Drawing.Point(12, 31);
                comboBoxCounties2.Size = new System.Drawing.Size(320, 20);
                comboBoxCounties2.Visible = true;
                comboBoxCounties2.Items.Add("--- Select County2 ---");
                comboBoxCounties2.SelectedIndex = 0;
                comboBoxCounties2.DropDownStyle = ComboBoxStyle.DropDownList;

                // Hide extraneous controls
                txtValue.Visible = false;
                comboBoxComponents.Visible = false;
                comboBoxCounties1.Visible = false;
                comboBoxCounties3.Visible = false;

                // Add counties to comboBox
                foreach (CountyData countyData in counties)
                {
                    comboBoxCounties2.Items.Add(countyData.Name);
                }
            }
            else
            {
                this.txtValue.Focus();
                comboBoxCounties2.Visible = false;
            }

            // If this is specifically for changing county3, show the dropdown list of counties instead of the textbox
            if (cellColumnLabel == "County3:")
            {
                this.Controls.Add(comboBoxCounties3);
                comboBoxCounties3.Location = new System.Drawing.Point(12, 31);
                comboBoxCounties3.Size = new System.Drawing.Size(320, 20);
                comboBoxCounties3.Visible = true;
                comboBoxCounties3.Items.Add("--- Select County3 ---");
                comboBoxCounties3.SelectedIndex = 0;
                comboBoxCounties3.DropDownStyle = ComboBoxStyle.DropDownList;

                // Hide extraneous controls
                txtValue.Visible = false;
                comboBoxComponents.Visible = false;
                comboBoxCounties1.Visible = false;
                comboBoxCounties2.Visible = false;

                // Add counties to comboBox
                foreach (CountyData countyData in counties)
                {
                    comboBoxCounties3.Items.Add(countyData.Name);
                }
            }
            else
            {
                this.txtValue.Focus();
                comboBoxCounties3.Visible = false;
            }
        }

        /// <summary>
        /// Each editor block below runs in turn but acts only when its control is visible. The
        /// constructor leaves exactly one editor visible, so one field is written per click.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            // OK is set first and passed to UpdatePlotFileChanges below. The editor blocks then
            // change DialogResult to Cancel after writing.
            DialogResult = DialogResult.OK;

            // First check for if the combobox for the Component Names is for selecting component names, and if an item is actually selected
            if (comboBoxComponents.Visible && comboBoxComponents.SelectedIndex != 0)
            {
                // DataBoundItem is cast straight to ECSO_SheetData, so every row in the grid must
                // be bound to that type.
                foreach (DataGridViewRow r in Program.mainForm.dataGridViewSheets.SelectedRows)
                {
                    ECSO_SheetData sheetData = (ECSO_SheetData)r.DataBoundItem;
                    sheetData.ComponentName = comboBoxComponents.Text;
                }
                // Both refresh calls run once, after every selected row has its new ComponentName.
                Program.mainForm.UpdatePlotFileChanges(DialogResult);
                Program.mainForm.UpdateComponentsTreeViewImages();
                DialogResult = DialogResult.Cancel;
            }
            else 
            {
                // Reaching here with the drop-down visible means the placeholder at index 0 is
                // still selected.
                if (comboBoxComponents.Visible)
                {
                    MessageBox.Show("Please select a Component!", "Edit Cell(s) Value", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    errorMessage = true;
                }
            }

            // The checked state maps directly to AllowPlotting for each selected row. DialogResult
            // then becomes Cancel, as in the other editor blocks.
            if (checkBoxAllowPlotting.Visible)
            {
                foreach (DataGridViewRow r in Program.mainForm.dataGridViewSheets.SelectedRows)
                {
                    ECSO_SheetData sheetData = (ECSO_SheetData)r.DataBoundItem;

                    if (checkBoxAllowPlotting.Checked)
                    {
                        sheetData.AllowPlotting = true;
                    }
                    else
                    {
                        sheetData.AllowPlotting = false;
                    }
                    // The save controls are enabled inside the loop, so with no selected rows they
                    // stay as they were.
                    Program.mainForm.btnSaveChanges.Enabled = true;
                    Program.mainForm.saveChangesToolStripMenuItem.Enabled = true;
                }
                DialogResult = DialogResult.Cancel;
            }
            // First check for if the combobox for the County1 is for selecting counties, and if an item is actually selected
            if (comboBoxCounties1.Visible && comboBoxCounties1.SelectedIndex != 0)
            {
                foreach (DataGridViewRow r in Program.mainForm.dataGridViewSheets.SelectedRows)
                {
                    ECSO_SheetData sheetData = (ECSO_SheetData)r.DataBoundItem;
                    // Text of the selected item, not its index, is stored, so the value is the
                    // county name shown in the list.
                    sheetData.County1 = comboBoxCounties1.Text;
                    Program.mainForm.btnSaveChanges.Enabled = true;
                    Program.mainForm.saveChangesToolStripMenuItem.Enabled = true;

                }
                DialogResult = DialogResult.Cancel;
            }
            else 
            {
                // Same placeholder check as for components: the county drop-down is visible but
                // still at index 0.
                if (comboBoxCounties1.Visible)
                {
                    MessageBox.Show("Please select a County!", "Edit Cell(s) Value", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    errorMessage = true;
                }
            }

            // First check for if the combobox for the County2 is for selecting counties, and if an item is actually selected
            if (comboBoxCounties2.Visible && comboBoxCounties2.SelectedIndex != 0)
            {
                foreach (DataGridViewRow r in Program.mainForm.dataGridViewSheets.SelectedRows)
                {
                    ECSO_SheetData sheetData = (ECSO_SheetData)r.DataBoundItem;
                    sheetData.County2 = comboBoxCounties2.Text;
                    Program.mainForm.btnSaveChanges.Enabled = true;
                    Program.mainForm.saveChangesToolStripMenuItem.Enabled = true;

                }
                DialogResult = DialogResult.Cancel;
            }
            else 
            {
                if (comboBoxCounties2.Visible)
                {
                    MessageBox.Show("Please select a County!", "Edit Cell(s) Value", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    errorMessage = true;
                }
            }

            // First check for if the combobox for County3 is for selecting counties, and if an item is actually selected
            if (comboBoxCounties3.Visible && comboBoxCounties3.SelectedIndex != 0)
            {
                foreach (DataGridViewRow r in Program.mainForm.dataGridViewSheets.SelectedRows)
                {
                    ECSO_SheetData sheetData = (ECSO_SheetData)r.DataBoundItem;
                    sheetData.County3 = comboBoxCounties3.Text;
                    Program.mainForm.btnSaveChanges.Enabled = true;
                    Program.mainForm.saveChangesToolStripMenuItem.Enabled = true;

                }
                DialogResult = DialogResult.Cancel;
            }
            else 
            {
                if (comboBoxCounties3.Visible)
                {
                    MessageBox.Show("Please select a County!", "Edit Cell(s) Value", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    errorMessage = true;
                }
            }

            // Since the Value being set is from a textbox...
            if (this.txtValue.Visible)
            {
                // Each selected row is searched for the cell whose column header equals the label
                // with trailing colons removed; for example, "Drawn By:" becomes "Drawn By". Only
                // the first matching cell is handled, then the cell loop stops.
                foreach (DataGridViewRow r in Program.mainForm.dataGridViewSheets.SelectedRows)
                {
                    ECSO_SheetData sheetData = (ECSO_SheetData)r.DataBoundItem;

                    foreach (DataGridViewCell c in r.Cells)
                    {
                        // Match the appropriate column by the header of the column
                        if (c.OwningColumn.HeaderText == this.labelColumnName.Text.TrimEnd(':'))
                        {
                            // The header text selects which ECSO_SheetData property receives the
                            // text box value. Only headers listed as cases change a property.
                            switch (c.OwningColumn.HeaderText)
                            {
                                // Set the appropriate member for the object (ECSO_SheetData) being modified

                                // GENERAL INFORMATION
                                case "Sheet Title":             sheetData.SheetTitle                    = this.txtValue.Text;      break;
                                case "Sheet Description":       sheetData.SheetDescription              = this.txtValue.Text;      break;
                                case "FPID1":                     sheetData.FPID1                           = this.txtValue.Text;      break;
                                case "FPID2":                     sheetData.FPID2                           = this.txtValue.Text;      break;
                                case "FPID3":                     sheetData.FPID3                           = this.txtValue.Text;      break;
                                case "Road #":                  sheetData.RoadNumber                    = this.txtValue.Text;      break;
                                case "Project Description":     sheetData.ProjectDescription            = this.txtValue.Text;      break;
                                case "Structures Project Name": sheetData.StructProjectName             = this.txtValue.Text;      break;

                                // Electronic Signing and Sealing section
                                case "Designed By":             sheetData.DesignedBy                    = this.txtValue.Text;      break;
                                case "Design Checked By":       sheetData.DesignCheckedBy               = this.txtValue.Text;      break;
                                case "Drawn By":                sheetData.DrawnBy                       = this.txtValue.Text;      break;
                                case "Drawing Checked By":      sheetData.DrawingCheckedBy              = this.txtValue.Text;      break;
                                case "E-Signature":             sheetData.ESignature                    = this.txtValue.Text;      break;
                            }
                            // Green text marks the edited cell in the grid.
                            c.Style.ForeColor = System.Drawing.Color.Green;
                            break;
                        }
                    }
                }
            }
            
            // Close only if there are no errors in this form
            if(!errorMessage)
            {
                // Selection is cleared only after all writes, because every loop above reads
                // SelectedRows. Columns are then resized to fit the new values, and RefreshEdit
                // reloads the current cell from its data source.
                Program.mainForm.dataGridViewSheets.ClearSelection();
                Program.mainForm.dataGridViewSheets.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
                Program.mainForm.dataGridViewSheets.RefreshEdit();
                this.Close();
            }
            else
            {
                // When the form is shown modally, any DialogResult other than None closes it after
                // this handler, so None keeps it open for another choice. The flag is reset so the
                // next click starts clean.
                DialogResult = DialogResult.None;
                errorMessage = false;
            }
        }

        /// <summary>
        /// Writes nothing to the sheet data; it only clears the grid selection and closes.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Program.mainForm.dataGridViewSheets.ClearSelection();
            this.Close();

        }
        /// <summary>
        /// Only the Sheet Title editor filters keys. For any other label the switch has no matching
        /// case, and every character is accepted.
        /// </summary>
        private void txtValue_KeyPress(object sender, KeyPressEventArgs e){
            string cellColumnLabel = "";
            cellColumnLabel = labelColumnName.Text;
     
            switch (cellColumnLabel)
            {
                case "Sheet Title:":
                    // Each listed character is refused as it is typed, after a message box names
                    // it.
                    if((e.KeyChar == '\\') || (e.KeyChar == ',') || (e.KeyChar == '<') || (e.KeyChar == '>') || 
                        (e.KeyChar == '/') || (e.KeyChar == '?') || (e.KeyChar == '\"') || (e.KeyChar == '\'') ||
                        (e.KeyChar == ':') || (e.KeyChar == ';') || (e.KeyChar == '*') || (e.KeyChar == '|') || 
                        (e.KeyChar == '='))
                    {
                        MessageBox.Show(" Invalid character ' " + e.KeyChar + " ' for this field.", "SheetSetOrganizer Character Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        e.Handled = true; // To ignore the character pressed.
                    }
                    break;
            }
        }

        /// <summary>
        /// Builds the text box, label and two buttons shared by every editor. The county, component
        /// and check box controls are set up by the constructor instead, which runs after this
        /// method.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CellEditForm));
            this.btnApply = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.labelColumnName = new System.Windows.Forms.Label();
            this.txtValue = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // btnApply
            // 
            this.btnApply.Image = resources.GetObject("btnApply.Image") as System.Drawing.Image;
            this.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnApply.Location = new System.Drawing.Point(166, 57);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(80, 25);
            this.btnApply.TabIndex = 2;
            this.btnApply.Text = "Apply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Image = resources.GetObject("btnCancel.Image") as System.Drawing.Image;
            this.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnCancel.Location = new System.Drawing.Point(252, 57);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(80, 25);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // labelColumnName
            // 
            this.labelColumnName.BackColor = System.Drawing.SystemColors.Control;
            this.labelColumnName.Location = new System.Drawing.Point(12, 9);
            this.labelColumnName.Name = "labelColumnName";
            this.labelColumnName.Size = new System.Drawing.Size(320, 13);
            this.labelColumnName.TabIndex = 2;
            this.labelColumnName.Text = "labelColumnName";
            this.labelColumnName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtValue
            // 
            this.txtValue.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            this.txtValue.Location = new System.Drawing.Point(12, 31);
            this.txtValue.Name = "txtValue";
            this.txtValue.Size = new System.Drawing.Size(320, 20);
            this.txtValue.TabIndex = 1;
            this.txtValue.KeyPress += new KeyPressEventHandler(this.txtValue_KeyPress);
            // 
            // CellEditForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(344, 94);
            this.Controls.Add(this.txtValue);
            this.Controls.Add(this.labelColumnName);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnApply);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CellEditForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Edit Cell(s) Value";
            this.TopMost = true;
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// base.Dispose also disposes the controls held in Controls, including the editors the
        /// constructor added.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
