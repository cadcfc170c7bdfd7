/*
 * Static helpers for the sheet organizer UI. They cover regex character checks and selection-count
 * guards on the sheets grid. They also test a sheet list for foreign sheets and save column
 * choices to the current user's registry. Each selection guard returns true only when the selected
 * row count fits its rule; otherwise it shows a warning box and returns false, so a caller can
 * gate an operation on a single call.
 */
using PELTELIN.CADD.Civil3D;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace SheetSetOrganizer
{
    public static class SheetSetOrganizerUtilities
    {
        /// <summary>
        /// Reports if the string contains only alpha
        /// </summary>
        public static bool IsAlpha(string strToCheck)
        {
            // The pattern matches any character outside A–Z and a–z, so the method returns true
            // only if none is found. "Abc" gives true and "A1" gives false. An empty string also
            // gives true, and accented letters count as non-alpha.
            System.Text.RegularExpressions.Regex rg = new System.Text.RegularExpressions.Regex(@"[^a-zA-Z]");
            return !rg.IsMatch(strToCheck);
        }

        /// <summary>
        /// reports if the string contains only numbers
        /// </summary>
        public static bool IsNumeric(string strToCheck)
        {
            // Same scheme for digits 0–9: "123" gives true, while "-5", "1.5" and " 1" give false,
            // and an empty string gives true.
            System.Text.RegularExpressions.Regex rg = new System.Text.RegularExpressions.Regex(@"[^0-9]");
            return !rg.IsMatch(strToCheck);
        }

        /// <summary>
        /// reports true if any sheets selected
        /// </summary>
        public static bool SheetsSelected(DataGridView dataGridViewSheets)
        {
            // Counts whole selected rows only; cells selected without their row do not count.
            if (dataGridViewSheets.SelectedRows.Count > 0)
                return true;
            else
            {
                MessageBox.Show("No Sheets Selected!\n\n" +
                    "You must select at least 1 Sheet to perform this operation.",
                                "Select Sheets",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
                return false;
            }
        }

        /// <summary>
        /// reports if user selected only one sheet in the Datagridview
        /// </summary>
        public static bool SingleSheetSelected(DataGridView dataGridViewSheets)
        {
            // Zero and more-than-one selections get separate warnings; only a count of exactly one
            // passes.
            if (dataGridViewSheets.SelectedRows.Count < 1)
            {
                MessageBox.Show("No Sheet Selected!\n\n" +
                    "You must select Only 1 Sheet to perform this operation.",
                                "Select Sheet",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
                return false;
            }
            else if (dataGridViewSheets.SelectedRows.Count > 1)
            {
                MessageBox.Show("More than 1 Sheet Selected!\n\n" +
                    "You Must select Only 1 Sheet to perform this operation.",
                                "Select Sheet",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// reports if user selected only MULTIPLE sheet in the Datagridview
        /// </summary>
        public static bool MultipleSheetsSelected(DataGridView dataGridViewSheets)
        {
            if (dataGridViewSheets.SelectedRows.Count < 1)
            {
                MessageBox.Show("No Sheets Selected!\n\n" +
                    "You Must select more than 1 Sheet to perform this operation.",
                                "Select Sheets",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
                return false;
            }
            else if (dataGridViewSheets.SelectedRows.Count <= 1)
            {
                MessageBox.Show("Only 1 Sheet Selected!\n\n" +
                    "You Must select more than 1 Sheet to perform this operation.",
                                "Select Sheets",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// determines whether any sheet in the list is foreign
        /// </summary>
        public static bool ContainsForeignSheets(List<ECSO_SheetData> sheetDataList)
        {

            // Returns at the first foreign sheet found; an empty list gives false.
            foreach (ECSO_SheetData sheet in sheetDataList)
            {
                if (sheet.IsForeignSheet)
                {
                    return true;
                }

            }

            return false;
        }

        /// <summary>		
        /// determines whether all sheets in the list foreign
        /// </summary>		
        public static bool ContainsOnlyForeignSheets(List<ECSO_SheetData> sheetDataList)
        {
            // Returns at the first non-foreign sheet; an empty list gives true, so an empty list
            // passes both this test and fails the one above.
            foreach (ECSO_SheetData sheet in sheetDataList)
            {
                if (!sheet.IsForeignSheet)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Saves the registry settings for which column are selected.
        /// </summary>
        public static void SaveSheetColumnDisplaySettings(string[] selectedColumns)
        {
            // CreateSubKey opens the key under HKEY_CURRENT_USER if it exists or creates it
            // otherwise, using the path held in the form's AppSettings.
            Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Program.mainForm.AppSettings.UserRegistrySheetColumnDisplay);
            // Passing a string array makes SetValue store a multi-string value, one entry per
            // column name, under the name held in AppSettings.
            key.SetValue(Program.mainForm.AppSettings.SelectedColumnsRegistryName, selectedColumns);
        }

    }
}
