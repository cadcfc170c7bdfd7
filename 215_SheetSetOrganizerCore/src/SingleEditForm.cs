/*
 * Edits one sheet record in a dialog. The constructor stores the caller's sheet data object, and
 * the Load handler fills the county and component lists and copies the record's fields into the
 * controls. Apply writes every control back onto that same object, flags it as needing saving and
 * enables the save controls on mainForm. The custom-properties grid is bound directly to the
 * record's list, so grid edits go to that list rather than through Apply. Sheet Name is rebuilt
 * from number and title only after loading has finished.
 */
using System;
using CountyData = PELTELIN.CADD.Common.Core.CountyData;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml.Serialization;
using static PELTELIN.CADD.Common.ComponentsXMLData;

namespace SheetSetOrganizerCore
{
    public partial class SingleEditForm : Form
    {
        /// <summary>
        /// The record being edited. The constructor replaces this default with the caller's object,
        /// and Apply changes that object in place, so the caller sees the edits through its own
        /// reference.
        /// </summary>
        private PELTELIN.CADD.Civil3D.Core.ECSO_SheetData selectedRowSheetData = new PELTELIN.CADD.Civil3D.Core.ECSO_SheetData();
        /// <summary>
        /// Stays false while Load fills the text boxes, so the TextChanged events raised by that
        /// filling don't rebuild Sheet Name. It is set true as Load's last step.
        /// </summary>
        private bool isFormLoaded = false;

        public SingleEditForm(PELTELIN.CADD.Civil3D.Core.ECSO_SheetData selectedRowSheetDataIn)
        {
            // Controls exist after this call, but they are only filled with data in Load.
            InitializeComponent();
            selectedRowSheetData = selectedRowSheetDataIn;
        }

        public void SingleEditForm_Load(object sender, EventArgs e)
        {

            // Each county name is added to all three combo boxes in the same order, so the three
            // lists match.
            List<CountyData> countiesList = PELTELIN.CADD.Common.Core.Counties.GetCounties();

            foreach (CountyData countyData in countiesList)
            {
               this.comboBoxCounties1.Items.Add(countyData.Name);
               this.comboBoxCounties2.Items.Add(countyData.Name);
               this.comboBoxCounties3.Items.Add(countyData.Name);
            }

            PELTELIN.CADD.Common.ComponentsXMLData components = PELTELIN.CADD.Common.Core.Utilities.GetDefaultSheetComponents();	

            foreach (PELTELIN.CADD.Common.ComponentsXMLData.ComponentData componentData in components.ComponentsList)
            {
                comboBoxComponents.Items.Add(componentData.ComponentName);
            }

            // These assignments raise TextChanged, but UpdateSheetName does nothing yet, so
            // txtSheetName keeps the stored SheetName exactly as saved.
            this.txtSheetNumber.Text = selectedRowSheetData.SheetNumber;
            this.txtSheetName.Text = selectedRowSheetData.SheetName;
            this.txtSheetTitle.Text = selectedRowSheetData.SheetTitle;
            this.txtSheetDescription.Text = selectedRowSheetData.SheetDescription;
            this.txtRoadNumber.Text = selectedRowSheetData.RoadNumber;
            this.txtProjectDescription.Text = selectedRowSheetData.ProjectDescription;
            this.txtFPID1.Text = selectedRowSheetData.FPID1;
            this.txtFPID2.Text = selectedRowSheetData.FPID2;
            this.txtFPID3.Text = selectedRowSheetData.FPID3;
            this.txtDesignCheckedBy.Text = selectedRowSheetData.DesignCheckedBy;
            this.txtDesignedBy.Text = selectedRowSheetData.DesignedBy;
            this.txtDrawingCheckedBy.Text = selectedRowSheetData.DrawingCheckedBy;
            this.txtDrawnBy.Text = selectedRowSheetData.DrawnBy;
            this.txtStructProjectName.Text = selectedRowSheetData.StructProjectName;
            // Assigning SelectedText puts the stored string into the edit portion instead of
            // selecting a list item, so a value not in the list still appears.
            this.comboBoxCounties1.SelectedText = selectedRowSheetData.County1;
            this.comboBoxCounties2.SelectedText = selectedRowSheetData.County2;
            this.comboBoxCounties3.SelectedText = selectedRowSheetData.County3;
            this.comboBoxComponents.SelectedText = selectedRowSheetData.ComponentName;

            PopulateCustomPropertiesDataGridView();

            txtProjectDescription.Focus();
            isFormLoaded = true;
        }


        private void PopulateCustomPropertiesDataGridView()
        {
            // Columns are generated from the list's item type. The first one is locked so that
            // only the later columns can be edited.
            dataGridViewCustomProperties.DataSource = selectedRowSheetData.CustomPropertyBagDataList;

            dataGridViewCustomProperties.Columns[0].ReadOnly = true;
        }

        private void UpdateSheetName()
        {
            if(isFormLoaded)
            {
                // Example: number "C-101" and title "PLAN" give "C-101 PLAN"; an empty title gives
                // "C-101 " with a trailing space.
                this.txtSheetName.Text = this.txtSheetNumber.Text + " " + this.txtSheetTitle.Text;
            }
        }
        private void txtSheetNumber_TextChanged(object sender, EventArgs e)
        {
            UpdateSheetName();
        }

        private void txtSheetTitle_TextChanged(object sender, EventArgs e)
        {
            UpdateSheetName();
        }

        private void tabEditControlLayout_Selecting(object sender, TabControlCancelEventArgs e)
        {
            // The condition reduces to txtSheetTitle.ReadOnly alone, so when it is true, switching
            // to any tab is cancelled.
            if (txtSheetTitle.ReadOnly == true || (e.TabPage == tabCustomProperties && txtSheetTitle.ReadOnly == true))
            {
                e.Cancel = true;
            }
        }

        private void txtSheetTitle_KeyPress(object sender, KeyPressEventArgs e)
        {

            // Only typed keystrokes are checked here. Each listed character brings up an error box
            // instead of being inserted.
            if ( (e.KeyChar == '\\') || (e.KeyChar == ',') || (e.KeyChar == '<') || (e.KeyChar == '>') || 
                (e.KeyChar == '/') || (e.KeyChar == '?') ||  (e.KeyChar == '"') || (e.KeyChar == '\'') || 
                (e.KeyChar == ':') || (e.KeyChar == ';') || (e.KeyChar == '*') ||  (e.KeyChar == '|') ||
                (e.KeyChar == '='))
            {
                MessageBox.Show(" Invalid character ' " + e.KeyChar.ToString() + " ' for this field.", "SheetSetOrganizer Character Error", MessageBoxButtons.OK, MessageBoxIcon.Error);

                // Marking the key handled keeps the rejected character out of the text box.
                e.Handled = true;
            }
          
        }
        private void btnApply_Click(object sender, EventArgs e)
        {
            this.selectedRowSheetData.SheetNumber = this.txtSheetNumber.Text;
            this.selectedRowSheetData.SheetTitle = this.txtSheetTitle.Text;
            // Takes the derived name if the number or title changed after load; otherwise it takes
            // the stored name shown at load.
            this.selectedRowSheetData.SheetName = this.txtSheetName.Text;
            this.selectedRowSheetData.SheetDescription = this.txtSheetDescription.Text;
            this.selectedRowSheetData.RoadNumber = this.txtRoadNumber.Text;
            this.selectedRowSheetData.ProjectDescription = this.txtProjectDescription.Text;
            this.selectedRowSheetData.FPID1 = this.txtFPID1.Text;
            this.selectedRowSheetData.FPID2 = this.txtFPID2.Text;
            this.selectedRowSheetData.FPID3 = this.txtFPID3.Text;
            this.selectedRowSheetData.DesignCheckedBy = this.txtDesignCheckedBy.Text;
            this.selectedRowSheetData.DesignedBy = this.txtDesignedBy.Text;
            this.selectedRowSheetData.DrawingCheckedBy = this.txtDrawingCheckedBy.Text;
            this.selectedRowSheetData.DrawnBy = this.txtDrawnBy.Text;
            this.selectedRowSheetData.StructProjectName = this.txtStructProjectName.Text;
            this.selectedRowSheetData.County1 = comboBoxCounties1.Text;
            this.selectedRowSheetData.County2 = comboBoxCounties2.Text;
            this.selectedRowSheetData.County3 = comboBoxCounties3.Text;
            this.selectedRowSheetData.ComponentName = comboBoxComponents.Text;
            
            // Marks the record so that later save logic knows it changed; the mainForm calls
            // refresh the tree images and enable both save controls.
            this.selectedRowSheetData.NeedsSaving = true;

            mainForm.UpdateComponentsTreeViewImages();
            mainForm.btnSaveChanges.Enabled = true;
            mainForm.saveChangesToolStripMenuItem.Enabled = true;
            // Lets a ShowDialog caller tell Apply (OK) from Cancel.
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();
        }

       
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }
    }
}
