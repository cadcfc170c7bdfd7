using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using PELTELIN.CADD.Civil3D.Core;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Class using to display main menu of the Sheet Set Organizer Core application
    /// </summary>
    public partial class MainMenu : System.Windows.Forms.Form
    {
        /// <summary>
        /// Sets ComponentRefId from ComponentName, for example "Lighting Plans" gives "5" and
        /// "Right of Way Maps" gives "10". The ids are strings, not numbers.
        /// </summary>
        public void UpdateComponentReferenceId(ECSO_SheetData sheetData)
        {
            // String switch cases compare exactly and are case-sensitive, so "roadway plans" does
            // not match "Roadway Plans".
            switch (sheetData.ComponentName)
            {
                case "Primary Component":
                    sheetData.ComponentRefId = "0";
                    break;

                case "Roadway Plans":
                    sheetData.ComponentRefId = "1";
                    break;

                case "Signing and Pavement Marking Plans":
                    sheetData.ComponentRefId = "2";
                    break;

                case "Signalization Plans":
                    sheetData.ComponentRefId = "3";
                    break;

                case "Intelligent Transportation System (ITS) Plans":
                    sheetData.ComponentRefId = "4";
                    break;

                case "Lighting Plans":
                    sheetData.ComponentRefId = "5";
                    break;

                case "Landscape Plans":
                    sheetData.ComponentRefId = "6";
                    break;

                case "Architectural Plans":
                    sheetData.ComponentRefId = "7";
                    break;

                case "Structures Plans":
                    sheetData.ComponentRefId = "8";
                    break;

                case "Utility Joint Participation Agreement Plans":
                    sheetData.ComponentRefId = "9";
                    break;

                case "Right of Way Maps":
                    sheetData.ComponentRefId = "10";
                    break;

                case "Unknown":
                    sheetData.ComponentRefId = "99";
                    break;

                // Any name not listed above, including one that differs only in case or spacing,
                // or a null name, is rewritten to "Unknown" so that the name and the id "99"
                // always agree.
                default:
                    sheetData.ComponentName = "Unknown";
                    sheetData.ComponentRefId = "99";
                    break;
            }
        }

        private void dataGridViewSheets_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            string strFilePath = "";
            try
            {
                //----------------------------------------------------------//
                //                 Click on File Path to View PDF              //
                //----------------------------------------------------------//
                if (this.dataGridViewSheets.Columns[e.ColumnIndex].HeaderText == "Plot File Path")
                {
                    // An empty cell has a null Value, so ToString throws. The catch below then
                    // reports it with a blank file name.
                    strFilePath = this.dataGridViewSheets.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();

                    //Add .pdf extension if not already another extension
                    FileInfo file = new FileInfo(strFilePath);
                    // Extension is empty only when the name has no dot suffix. "C:\Plots\Sheet01"
                    // becomes "C:\Plots\Sheet01.pdf", while "Sheet01.dwf" is left as it is.
                    if (file.Extension == "")
                    {
                        strFilePath = strFilePath + ".pdf";
                    }

                    //Create new ProcessStartInfo object and pass selected file path into constructor
                    ProcessStartInfo process = new ProcessStartInfo(strFilePath);
                    // On .NET 8 UseShellExecute defaults to false, which would try to run the PDF
                    // as a program. True hands the path to the shell, which opens it with the
                    // associated application.
                    process.UseShellExecute = true;

                    //Open Applications
                    Process.Start(process);
                }
            }
            catch (Exception ex)
            {
                // This covers a bad path, a missing file, a file type with no associated program,
                // and an empty cell.
                MessageBox.Show("Warning: Unable to open file with associated default program.\n\nFile Name: " + strFilePath + "\n\nMessage: " + ex.Message.ToString() + ".", "View Existing File", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Event handler will loop here to select all sheet set row in ListBox
        /// 
        /// Event Handler for clicking btnSelectAllSheetSets.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSelectAllSheetSets_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in listViewDSTFiles.Items)
            {
                item.Checked = true;
            }
        }

        /// <summary>
        /// Event handler will loop here to de-select all sheet set row in ListBox
        /// 
        /// Event Handler for clicking btnDeselectAllSheetSets.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDeselectAllSheetSets_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in listViewDSTFiles.Items)
            {
                item.Checked = false;
            }
        }

        /// <summary>
        /// Event handler will loop here to invert selection of sheet set 
        /// checkboxes in ListBox
        /// 
        /// Event Handler for clicking btnInvertSheetSetSelection.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnInvertSheetSetSelection_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in listViewDSTFiles.Items)
            {
                // Each checkbox is flipped independently, so checked and unchecked items swap in
                // one pass.
                if (item.Checked)
                {
                    item.Checked = false;
                }
                else
                {
                    item.Checked = true;
                }
            }
        }

        /// <summary>
        /// Event handler will select all sheets in DataGridView
        /// 
        /// Event Handler for clicking btnSelectAllSheets.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSelectAllSheets_Click(object sender, EventArgs e)
        {
            this.dataGridViewSheets.SelectAll();
        }

        /// <summary>
        /// Event handler will de-select all sheets in DataGridView
        /// 
        /// Event Handler for clicking btnDeselectAllSheets.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDeselectAllSheets_Click(object sender, EventArgs e)
        {
            this.dataGridViewSheets.ClearSelection();
        }

        /// <summary>
        /// Event handler will loop here to invert selection of sheets in DataGridView
        /// 
        /// Event Handler for clicking btnInvertSheetSelection.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnInvertSheetSelection_Click(object sender, EventArgs e)
        {
            foreach (DataGridViewRow row in this.dataGridViewSheets.Rows)
            {
                // Each row is tested against the current selection before it is flipped. A row
                // only changes its own state, so the loop order does not affect the result.
                if (this.dataGridViewSheets.SelectedRows.Contains(row))
                {
                    row.Selected = false;
                }
                else
                {
                    row.Selected = true;
                }
            }
        }

        /// <summary>
        /// Event Handler for clicking btnCreateProjectPDF.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCreateProjectPdf_Click(object sender, EventArgs e)
        {
            //----------------------------------------------------------//
            //           Save Changes before Plotting                   //
            //----------------------------------------------------------//
            //If true then changes were made but not saved
            if (SaveChangesBeforePlotting())
            {
                // True means there are unsaved changes, so neither plotting nor the PDF merge
                // runs.
                return;
            }

            //----------------------------------------------------------//
            //                         Plot All Files                   //
            //----------------------------------------------------------//
            PlotAllSheets();

            //----------------------------------------------------------//
            //             Create Project PDF by Merging                //
            //----------------------------------------------------------//
            CreateProjectPDFFile();
        }

        /// <summary>
        /// Event Handler for clicking btnSaveChanges.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSaveChanges_Click(object sender, EventArgs e)
        {
            // Failure is reported in two ways. A false return points the user to the log file, and
            // an exception shows its message.
            try
            {
                //Call function to save changes back to AutoCAD Civil 3D
                if (!SaveChanges())
                {
                    MessageBox.Show("Unable to Save Changes back to AutoCAD Civil 3D!\n\nPlease check Log File for further details.",
                        "Save Changes", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Unable to Save Changes back to AutoCAD Civil 3D!\n\nError Message: " + ex.Message,
                    "Save Changes", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Event Handler for clicking btnExit.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnExit_Click(object sender, EventArgs e)
        {
            // Close raises FormClosing, so exiting with this button also goes through the
            // unsaved-changes prompt and the MRU save.
            this.Close();
        }

        /// <summary>
        /// Event Handler for EVENT: FormClosing
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void MainMenu_FormClosing(object sender, FormClosingEventArgs e)
        {
            //Check to see if project contains unsaved changes
            if (this.ContainsUnsavedChanges())
            {
                DialogResult result = MessageBox.Show("Warning: Unsaved Changes Found!\n\nThis Project contains changes that have not been saved back to AutoCAD Civil 3D." +
                    "\n\nPlease click \"Yes\" to save before Exiting or \"No\" to Exit without saving.\n\nSave Changes?",
                    "Exit", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                // Only "Yes" saves. The dialog has no Cancel, so the form always closes. The
                // result of SaveChanges is not checked, so the form closes whether or not the save
                // worked.
                if (result == DialogResult.Yes)
                {
                    //Call function to save changes
                    SaveChanges();
                }
            }

            // Save MRU list to registry
            this.mruManager.SaveSettingsToRegistry();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components is null when the designer created no container components. The null check
            // avoids disposing a missing container.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
