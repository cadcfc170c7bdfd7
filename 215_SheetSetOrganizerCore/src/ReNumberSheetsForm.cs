/*
 * Re-numbers the sheet rows selected in the main form's grid. The constructor copies the selected
 * rows' bound ECSO_SheetData items into a list and sorts it; the load handler then shows the path,
 * component name and count taken from that list. Each prefix, suffix, start or step change redraws
 * a five-number preview. Re-Number applies the same pattern to the sorted sheets once
 * ProjectValidator returns no errors.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PELTELIN.CADD.Civil3D.Core;

namespace SheetSetOrganizerCore
{
    public partial class ReNumberSheetsForm : System.Windows.Forms.Form
    {
        public ReNumberSheetsForm()
        {
            this.InitializeComponent();

            ECSO_SheetData bririnixSheet = new ECSO_SheetData();

            // The selection is read at construction, so it must already exist; at least one row is
            // expected because element 0 is read below.
            foreach (DataGridViewRow row in SheetSetOrganizerCore.mainForm.dataGridViewSheets.SelectedRows)
            {
                 bririnixSheet = (ECSO_SheetData)row.DataBoundItem;  
                selectedSheetDataList.Add(bririnixSheet);
            }

            // Sorting by ECSO_SheetData's default ordering fixes which sheet is first, and so
            // where the path and component name come from.
            selectedSheetDataList.Sort();
            dstFilePath = selectedSheetDataList[0].DstFilePath.ToUpper();
            componentName = selectedSheetDataList[0].ComponentName;
            numRows = selectedSheetDataList.Count;
        }

        private void ReNumberSheetsForm_Load(object sender, EventArgs e)
        {
            txtSheetSetFilePath.Text = dstFilePath;
            txtComponentName.Text = componentName;
            txtNumSheets.Text = numRows.ToString();
            
            SetFormatExampleText();
        }
 
        private void SetFormatExampleText()
        {
            string prefix = txtPrefix.Text;
            string suffix = txtSuffix.Text;

            int startNumber = Convert.ToInt32(numericUpDownStarting.Value);
            int increment = Convert.ToInt32(numericUpDownIncrement.Value);
            string tempString = "";
            string sheetNumString = "";

            // Builds five sample numbers. For example, prefix "C", start 1, step 2 and suffix "A"
            // give "C-1A, C-3A, C-5A, C-7A, C-9A".
            for (int i = 0; i < 5; i++)
            {
                if (!String.IsNullOrEmpty(prefix))
                {
                    sheetNumString = prefix.Trim() + "-" + (startNumber + (increment * i)).ToString() + suffix.Trim();

                }
                else
                {
                    sheetNumString = (startNumber + (increment * i)).ToString() + suffix.Trim();
                }

                tempString = tempString + sheetNumString + ", ";
            }

            // Five entries always leave a trailing ", " to strip, so LastIndexOf finds it.
            txtExampleFormat.Text = tempString.Remove(tempString.LastIndexOf(", "));            
        }

        private void txtPrefix_TextChanged(object sender, EventArgs e)
        {
            SetFormatExampleText();
        }

        private void numericUpDownStarting_ValueChanged(object sender, EventArgs e)
        {
            SetFormatExampleText();
        }

        private void numericUpDownIncrement_ValueChanged(object sender, EventArgs e)
        {
            SetFormatExampleText();
        }

        private void txtSuffix_TextChanged(object sender, EventArgs e)
        {
            SetFormatExampleText();
        }

        private void btnReNumber_Click(object sender, EventArgs e)
        {
            string prefix = txtPrefix.Text;
            string suffix = txtSuffix.Text;

            // Neither spinner sets decimal places, so these are whole numbers. A step of 0 gives
            // every sheet the same number.
            int startNumber = Convert.ToInt32(numericUpDownStarting.Value);
            int increment = Convert.ToInt32(numericUpDownIncrement.Value);
            int count = 0;
 
            // The sheet at position count in this order receives start + step × count.
            selectedSheetDataList.Sort();

            ProjectValidator validator = new ProjectValidator();

            // The validator gets the untrimmed prefix and the decimal spinner values, not the
            // trimmed strings used below.
            List<ValidationErrorReportData> errorList = validator.ValidateBeforeRenumbering(selectedSheetDataList, dstFilePath, componentName, txtPrefix.Text, numericUpDownStarting.Value, numericUpDownIncrement.Value);
            
            if (errorList.Count == 0)
            {
                DialogResult result = DialogResult.OK;

                if (result == DialogResult.OK)
                {
                    foreach (var bririnixData in selectedSheetDataList)
                    {
                        if (!String.IsNullOrEmpty(prefix))
                        {
                            bririnixData.SheetNumber = prefix.Trim() + "-" + (startNumber + (increment * count)).ToString() + suffix.Trim();
                        }
                        else
                        {
                            bririnixData.SheetNumber = (startNumber + (increment * count)).ToString() + suffix.Trim();
                        }

                        // The name is rebuilt as number, space, title, so it follows the new
                        // number.
                        bririnixData.SheetName = bririnixData.SheetNumber + " " + bririnixData.SheetTitle;
                        bririnixData.NeedsSaving = true;


                        SheetSetOrganizerCore.mainForm.UpdatePlottedFileInfo(bririnixData);


                        count++;
                    }

                    // The save controls are enabled only after every sheet has been renumbered and
                    // passed to the main form.
                    SheetSetOrganizerCore.mainForm.btnSaveChanges.Enabled = true;
                    SheetSetOrganizerCore.mainForm.saveChangesToolStripMenuItem.Enabled = true;

                    this.DialogResult = DialogResult.OK;
                }
                else
                {
                    this.Close();
                }

            }
            else
            {
                // If validation reports any error, its messages are shown, the form closes and no
                // sheet is changed.
                MessageBox.Show(this, "No sheets were renumbered.\n\n" + string.Join("\n", errorList.ConvertAll(error => error.ErrorMessage)), "Re-Number Sheets", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                this.Close();
            }

            // The grid selection is cleared on both the success path and the validation-failure
            // path.
            SheetSetOrganizerCore.mainForm.dataGridViewSheets.ClearSelection();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
