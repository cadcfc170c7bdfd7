/*
 * Static helpers for the organizer's forms: character checks on strings, guards that confirm how
 * many grid rows are selected, and saving the chosen sheet columns to the current user's registry.
 * The selection guards show the warning box themselves, so a caller only has to stop when they
 * return false.
 */
using System.Windows.Forms;
using Microsoft.Win32;
using System.Text.RegularExpressions;



namespace SheetSetOrganizerCore
{

    public static class SheetSetOrganizerUtilities
    {

        #region "Data Validation"

        /// <summary>
        /// Returns true when no character falls outside A–Z and a–z. An empty string therefore
        /// counts as alphabetic, while spaces or accented letters do not.
        /// </summary>
        public static bool IsAlpha(string strToCheck)
        {

            Regex objAlphaPattern = new Regex("[^a-zA-Z]");
            return !objAlphaPattern.IsMatch(strToCheck);

        }

        /// <summary>
        /// Same approach for the digits 0–9: "123" and an empty string give true, while "-5" and
        /// "1.5" give false.
        /// </summary>
        public static bool IsNumeric(string strToCheck)
        {

            Regex objNumericPattern = new Regex("[^0-9]");
            return !objNumericPattern.IsMatch(strToCheck);

        }

        #endregion

        #region "Select Sheets From DataGridView"

        public static bool SheetsSelected(DataGridView dataGridViewSheets)
        {
            if (dataGridViewSheets.SelectedRows.Count < 1)
            {
                MessageBox.Show("No Sheets Selected!" + "\n\nYou must select at least 1 Sheet to perform this operation.", "Select Sheets", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            else
            {
                return true;
            }

        }

        /// <summary>
        /// Passes only when exactly one row is selected, with separate warnings for none and for
        /// several.
        /// </summary>
        public static bool SingleSheetSelected(DataGridView dataGridViewSheets)
        {
            if (dataGridViewSheets.SelectedRows.Count < 1)
            {
                MessageBox.Show("No Sheet Selected!" + "\n\nYou must select Only 1 Sheet to perform this operation.", "Select Sheet", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            else if (dataGridViewSheets.SelectedRows.Count > 1)
            {
                MessageBox.Show("More than 1 Sheet Selected!" + "\n\nYou Must select Only 1 Sheet to perform this operation.", "Select Sheet", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            else
            {
                return true;
            }

        }

        /// <summary>
        /// Passes only for two or more rows. The second test is reached only when the count is at
        /// least 1, so it catches exactly one row.
        /// </summary>
        public static bool MultipleSheetsSelected(DataGridView dataGridViewSheets)
        {
            if (dataGridViewSheets.SelectedRows.Count < 1)
            {
                MessageBox.Show("No Sheets Selected!" + "\n\nYou Must select more than 1 Sheet to perform this operation.", "Select Sheets", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            else if (dataGridViewSheets.SelectedRows.Count <= 1)
            {
                MessageBox.Show("Only 1 Sheet Selected!" + "\n\nYou Must select more than 1 Sheet to perform this operation.", "Select Sheets", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            else
            {
                return true;
            }

        }

        #endregion

        #region "Save SheetColumn Display Settings"

        /// <summary>
        /// Opens the per-user key, creating it if absent, and writes the column names as a
        /// multi-string value, replacing any earlier list.
        /// </summary>
        public static void SaveSheetColumnDisplaySettings(string[] selectedColumns)
        {

            RegistryKey currentUserKey;

            currentUserKey = Registry.CurrentUser.CreateSubKey(mainForm.AppSettings.UserRegistrySheetColumnDisplay);
            currentUserKey.SetValue(mainForm.AppSettings.SelectedColumnsRegistryName, selectedColumns);

        }

        #endregion
    }

}
