/*
 * Lets the user overwrite chosen fields on several sheet-data objects in one pass. On load, every
 * field control starts disabled. The list view offers the main grid's column names, and checking
 * one enables the control whose Tag matches that name. A custom-property grid is bound to blank
 * copies of the first sheet's property names, and each row is unlocked by clicking its Edit cell.
 * Apply then copies each enabled control's text, and each ticked property's value, into every
 * selected sheet, so a control's Enabled state and a cell's Tag are the flags that decide what
 * gets written.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Common.Core;
using Utilities = PELTELIN.CADD.Common.Core.Utilities;
using System.Resources;
using System.Linq;


namespace SheetSetOrganizerCore
{
    public partial class MultiEditForm : Form
    {
        /// <summary>
        /// Holds the caller's list itself once the constructor runs, so Apply changes the caller's
        /// sheet objects in place rather than copies.
        /// </summary>
        List<PELTELIN.CADD.Civil3D.Core.ECSO_SheetData> selectedRowSheetDataList = new List<PELTELIN.CADD.Civil3D.Core.ECSO_SheetData>();
        /// <summary>
        /// Scratch sheet that is never one of the selected sheets; its custom-property list is the
        /// grid's data source, and Apply reads the entered values back from it.
        /// </summary>
        PELTELIN.CADD.Civil3D.Core.ECSO_SheetData tempSheetData = new PELTELIN.CADD.Civil3D.Core.ECSO_SheetData();

        public MultiEditForm(List<PELTELIN.CADD.Civil3D.Core.ECSO_SheetData> selectedRowSheetDataListIn)
        {
            InitializeComponent();
            selectedRowSheetDataList = selectedRowSheetDataListIn;
        }

        /// <summary>
        /// The order of these calls matters for the custom-property step: it indexes the first
        /// selected sheet, so the form needs at least one sheet, and an empty list makes that index
        /// throw.
        /// </summary>
        private void MultiEditForm_Load(object sender, EventArgs e)
        {
            DisableFormControls();
            LoadCounties();
            LoadComponents();
            PopulateEditableFieldsListView();
            PopulateRevisionsDataGridView();
            PopulateCustomPropertiesDataGridView();

            lblSelectedSheets.Text = "Number of Selected Sheets: " + selectedRowSheetDataList.Count.ToString();

        }

        /// <summary>
        /// Sets both Enabled and ReadOnly. Apply tests only Enabled, so clearing Enabled is what
        /// keeps each field from being written until its list item is checked.
        /// </summary>
        private void DisableFormControls()
        {
            txtSheetName.Enabled = false;
            txtSheetTitle.Enabled = false;
            txtSheetDescription.Enabled = false;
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


            txtSheetName.ReadOnly = true;
            txtSheetTitle.ReadOnly = true;
            txtSheetDescription.ReadOnly = true;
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
        }

        /// <summary>
        /// Each county name is added to all three combo boxes in the order the county list returns
        /// them. The boxes keep the default drop-down style, so Apply reads their Text and typed
        /// values pass through as well.
        /// </summary>
        private void LoadCounties()
        {
            List<CountyData> counties = Counties.GetCounties();
            foreach (CountyData county in counties)
            {
                comboBoxCounties1.Items.Add(county.Name);
                comboBoxCounties2.Items.Add(county.Name);
                comboBoxCounties3.Items.Add(county.Name);
            }
        }

        private void LoadComponents()
        {
            ComponentsXMLData componentsXMLData = Utilities.GetDefaultSheetComponents();
            foreach (ComponentsXMLData.ComponentData componentData in componentsXMLData.ComponentsList)
            {
                comboBoxComponents.Items.Add(componentData.ComponentName);
            }
        }

        /// <summary>
        /// Builds the checklist from the main form's sheet grid columns. An item only has an effect
        /// when its text equals a field control's Tag, such as "County2" or "DrawnBy".
        /// </summary>
        private void PopulateEditableFieldsListView()
        {
            foreach (DataGridViewColumn col in SheetSetOrganizerCore.mainForm.dataGridViewSheets.Columns)
            {
                string prop = col.Name;
                ListViewItem prop_List_View_Item = new ListViewItem(prop);
                prop_List_View_Item.Checked = false;

                // Columns named here never appear, so their values can't be changed from this
                // form. Columns with an empty name are dropped as well.
                if (prop == "SheetOrder" ||
                    prop == "SheetNumber" ||
                    prop == "DstFilePath" ||
                    prop == "OriginalSheetNumber" ||
                    prop == "OriginalSheetTitle" ||
                    prop == "OriginalSheetName" ||
                    prop == "OriginalComponentName" ||
                    prop == "DstCreateDate" ||
                    prop == "DstModifiedDate" ||
                    prop == "DwgFilePath" ||
                    prop == "")
                {
                    continue;

                }

                else
                {
                    dgListView.Items.Add(prop_List_View_Item);
                }
            }
        }

        // this method is the first iteration of creating a new revision entry for multiple selected sheets
        private void PopulateRevisionsDataGridView()
        {
            // Adds one blank revision entry to the scratch sheet. Nothing else in this form reads
            // it.
            PELTELIN.CADD.Civil3D.Core.ECSO_RevisionData revData = new PELTELIN.CADD.Civil3D.Core.ECSO_RevisionData();
            tempSheetData.RevisionDataList.Add(revData);
        }

        private void PopulateCustomPropertiesDataGridView()
        {

            // only need one custom property to populate the dgv as we are setting all sheets to a single value
            foreach (PELTELIN.CADD.Civil3D.Core.ECSO_CustomPropertyBagData customPropertyBagData in selectedRowSheetDataList[0].CustomPropertyBagDataList)
            {
                PELTELIN.CADD.Civil3D.Core.ECSO_CustomPropertyBagData tempCustomPropertyBagData = new PELTELIN.CADD.Civil3D.Core.ECSO_CustomPropertyBagData();
                tempCustomPropertyBagData.Name = customPropertyBagData.Name;
                tempCustomPropertyBagData.Value = "";

                tempSheetData.CustomPropertyBagDataList.Add(tempCustomPropertyBagData);
            }

            // Binding adds the property columns after the designer's Edit check box column, which
            // stays at index 0. Row i therefore matches entry i of the scratch list, and Apply
            // relies on that pairing.
            dataGridViewCustomProperties.DataSource = tempSheetData.CustomPropertyBagDataList;

            // Both bound columns start locked. Clicking a row's Edit cell unlocks cell 2 of that
            // row only.
            dataGridViewCustomProperties.Columns[1].ReadOnly = true;
            dataGridViewCustomProperties.Columns[2].ReadOnly = true;
            dataGridViewCustomProperties.Columns[2].DefaultCellStyle.BackColor = Color.FromArgb(235, 235, 235);



        }

        private void dgListView_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            //
            // This event is raised when a list item's checkbox is clicked, not when the item becomes selected
            //

            ListView YourListView = (ListView)sender;

            // Get the item that was checked or unchecked
            ListViewItem item = YourListView.Items[e.Index];

            // Get the text of the item
            string listViewControl = item.Text;

            //
            // if the e.CurrentValue is Checked and we are here, it is becoming unchecked so we want to disable it
            // if the e.CurrentValue is Unchecked and we are here, then it is becoming checked so we want to enable it
            //

            // iterate all the controls on the Project Info group box
            foreach (Control childControl in groupBoxProjectInfo.Controls)
            {
                // we need to do the casts this way since we need to check the childControl tags
                if (childControl.Tag != null && childControl.Tag.ToString() == listViewControl)
                {

                    // combo boxes
                    if (listViewControl == "County1" || listViewControl == "County2" || listViewControl == "County3")
                    {
                        // The cast holds only because the County tags belong to the combo boxes. A
                        // Tag on a combo box that is missing from this name test would fail the
                        // TextBox cast in the else branch.
                        ComboBox combo = (ComboBox)childControl;
                        // CurrentValue is the state before the click, so Checked here means the
                        // item is being unchecked.
                        if (e.CurrentValue == CheckState.Checked)
                        {
                            combo.Enabled = false;
                        }
                        else
                        {
                            combo.Enabled = true;
                        }
                    }

                    // text boxes
                    else
                    {
                        TextBox txtBox = (TextBox)childControl;

                        if (e.CurrentValue == CheckState.Checked)
                        {
                            txtBox.Enabled = false;
                            txtBox.ReadOnly = true;

                        }
                        else
                        {
                            txtBox.Enabled = true;
                            txtBox.ReadOnly = false;

                        }
                    }
                }
            }

            // Same enable and disable rule for the sheet group. Labels carry no Tag and are
            // skipped by the null test.
            foreach (Control childControl in groupBoxSheetInfo.Controls)
            {
                if (childControl.Tag != null && childControl.Tag.ToString() == listViewControl)
                {
                    if (listViewControl == "ComponentName")
                    {
                        ComboBox combo = (ComboBox)childControl;
                        if (e.CurrentValue == CheckState.Checked)
                        {
                            combo.Enabled = false;
                        }
                        else
                        {
                            combo.Enabled = true;
                        }
                    }

                    else
                    {
                        TextBox txtBox = (TextBox)childControl;
                        if (e.CurrentValue == CheckState.Checked)
                        {
                            txtBox.Enabled = false;
                            txtBox.ReadOnly = true;
                        }
                        else
                        {
                            txtBox.Enabled = true;
                            txtBox.ReadOnly = false;
                        }
                    }

                }
            }
        }      

        private void dataGridViewCustomProperties_CellClick(object sender, DataGridViewCellEventArgs e)
        {

            //
            // Combines the cell behavior of the boolean checkbox but also alters the behavior of the text box
            //

            if (e.RowIndex >= 0 && e.ColumnIndex == 0)
            {
                // The cell Tag, not its Value, is the real edit state, and Apply checks that Tag
                // for "Checked". A cell that has never been clicked has a null Tag and counts as
                // unchecked, so the first click on a row turns editing on.
                DataGridView dgv = (DataGridView)sender;

                DataGridViewCell checkedCell = dgv.Rows[e.RowIndex].Cells[e.ColumnIndex];

                // if the boolean checkbox is not checked
                if (checkedCell.Tag == null || checkedCell.Tag.ToString() == "Unchecked")
                {
                    // change the unchecked cell to checked
                    checkedCell.Tag = "Checked";
                    // Value is set only so the check box shows the change. The column maps true
                    // and false to string values, and nothing here reads Value back.
                    checkedCell.Value = true;

                    // alter the other cell in the row to be editable
                    dgv.Rows[e.RowIndex].Cells[2].ReadOnly = false;
                    dgv.Rows[e.RowIndex].Cells[2].Style.BackColor = Color.FromArgb(235, 235, 235);

                }

                //if the boolean checkbox is checked
                else
                {

                    // change the checked cell to unchecked
                    checkedCell.Tag = "Unchecked";
                    checkedCell.Value = false;

                    // alter the other cell in the row to be readonly
                    dgv.Rows[e.RowIndex].Cells[2].ReadOnly = true;
                    dgv.Rows[e.RowIndex].Cells[2].Style.BackColor = Color.FromArgb(235, 235, 235);
                }
            }
            }



        private void txtSheetTitle_KeyPress(object sender, KeyPressEventArgs e)
        {
            // sheet title is the only field we need to error check. All others can be left blank.
            if (e.KeyChar == '<' ||
                e.KeyChar == '=' ||
                e.KeyChar == '>' ||
                e.KeyChar == '?' ||
                e.KeyChar == '\"' ||
                e.KeyChar == '\'' ||
                e.KeyChar == '*' ||
                e.KeyChar == ',' ||
                e.KeyChar == '/' ||
                e.KeyChar == ':' ||
                e.KeyChar == ';' ||
                e.KeyChar == '\\' ||
                e.KeyChar == '|')
            {
                // Setting Handled after the message stops the character from reaching the box. For
                // example, typing "A/B" leaves "AB" and shows one error.
                MessageBox.Show(" Invalid character \' " + e.KeyChar.ToString() + " \' for this field.",
                    "SheetSetOrganizer Character Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                e.Handled = true;
            }

        }

        /// <summary>
        /// Runs before the tab changes, so setting Cancel keeps the user on the current tab. With
        /// four listed fields the switch is blocked; with five it is allowed.
        /// </summary>
        private void tabEditControlLayout_Selecting(object sender, TabControlCancelEventArgs e)
        {
            if (e.TabPage == tabCustomProperties)
            {
                // if the editable fields list holds fewer than 5 items this will not allow the user to switch to the custom properties tab
                if(dgListView.Items.Count <= 4)
                {
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Each field is written to every sheet only when its control is enabled. An enabled but
        /// empty box therefore clears that field on all sheets, while a disabled box leaves every
        /// sheet's own value alone.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            bool componentEdited = false;
            // Commits any cell still being edited into the bound scratch list. Without this, the
            // last typed value would not be in tempSheetData when the loop reads it.
            dataGridViewCustomProperties.EndEdit();
            foreach (PELTELIN.CADD.Civil3D.Core.ECSO_SheetData sheetData in selectedRowSheetDataList)
            {
                if (txtSheetTitle.Enabled)
                {
                    sheetData.SheetTitle = txtSheetTitle.Text;
                }
                if (txtSheetDescription.Enabled)
                {
                    sheetData.SheetDescription = txtSheetDescription.Text;
                }
                if (txtRoadNumber.Enabled)
                {
                    sheetData.RoadNumber = txtRoadNumber.Text;
                }
                if (txtProjectDescription.Enabled)
                {
                    sheetData.ProjectDescription = txtProjectDescription.Text;
                }
                if (txtFPID1.Enabled)
                {
                    sheetData.FPID1 = txtFPID1.Text;
                }
                if (txtFPID2.Enabled)
                {
                    sheetData.FPID2 = txtFPID2.Text;
                }
                if (txtFPID3.Enabled)
                {
                    sheetData.FPID3 = txtFPID3.Text;
                }
                if (comboBoxCounties1.Enabled)
                {
                    sheetData.County1 = comboBoxCounties1.Text;
                }
                if (comboBoxCounties2.Enabled)
                {
                    sheetData.County2 = comboBoxCounties2.Text;
                }
                if (comboBoxCounties3.Enabled)
                {
                    sheetData.County3 = comboBoxCounties3.Text;
                }
                if (comboBoxComponents.Enabled)
                {
                    sheetData.ComponentName = comboBoxComponents.Text;
                    // Recorded so the main form's component tree is refreshed once after the loop,
                    // not once for each sheet.
                    componentEdited = true;
                }
                if (txtDesignCheckedBy.Enabled)
                {
                    sheetData.DesignCheckedBy = txtDesignCheckedBy.Text;
                }
                if (txtDesignedBy.Enabled)
                {
                    sheetData.DesignedBy = txtDesignedBy.Text;
                }
                if (txtDrawingCheckedBy.Enabled)
                {
                    sheetData.DrawingCheckedBy = txtDrawingCheckedBy.Text;
                }
                if (txtDrawnBy.Enabled)
                {
                    sheetData.DrawnBy = txtDrawnBy.Text;
                }
                if (txtStructProjectName.Enabled)
                {
                    sheetData.StructProjectName = txtStructProjectName.Text;
                }
                // For each property row with a ticked Edit cell, the value is copied to every
                // property on the sheet with the same name. Properties the sheet lacks are
                // skipped. The loop stops at the scratch list's count, so the grid's extra new-row
                // line is never read.
                for (int i = 0; i < tempSheetData.CustomPropertyBagDataList.Count; i++)
                {
                    object editTag = dataGridViewCustomProperties.Rows[i].Cells[0].Tag;
                    if (editTag != null && editTag.ToString() == "Checked")
                    {
                        foreach (PELTELIN.CADD.Civil3D.Core.ECSO_CustomPropertyBagData customPropertyBagData in sheetData.CustomPropertyBagDataList)
                        {
                            if (customPropertyBagData.Name == tempSheetData.CustomPropertyBagDataList[i].Name)
                            {
                                customPropertyBagData.Value = tempSheetData.CustomPropertyBagDataList[i].Value;
                            }
                        }
                    }
                }

                // combine the Number and Title into the name then assign it.
                sheetData.SheetName = sheetData.SheetNumber + " " + sheetData.SheetTitle;
                // Every selected sheet is marked, and its name rebuilt, even when no field was
                // enabled. For example, a sheet numbered C-101 with title PLAN gets the name
                // "C-101 PLAN".
                sheetData.NeedsSaving = true;
            }

            if (componentEdited)
            {
                // ramification only gets processed if we edited the components. So we are only going to process it in that condition.
                SheetSetOrganizerCore.mainForm.UpdateComponentsTreeViewImages();                
            }

            // Turns on the main form's save button and save menu item so the pending changes can
            // be written out.
            SheetSetOrganizerCore.mainForm.btnSaveChanges.Enabled = true;
            SheetSetOrganizerCore.mainForm.saveChangesToolStripMenuItem.Enabled = true;

            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Nothing has been written to the sheets before Apply, so closing here leaves every
        /// selected sheet unchanged.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
