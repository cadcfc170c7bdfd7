/*
 * Saves sheet edits back to the CAD application and handles the main form's menu, toolbar and
 * control events. A save asks for confirmation and validates the master sheet list. It then stops
 * if the CAD application is already running, or starts it through the connector and writes sheet
 * subset changes before sheet data changes. After that it advances an active revision and
 * refreshes the composite keys and the grid. Closing and plotting first check every sheet's
 * NeedsSaving flag and offer a save. Tree and list selections are kept as the Tag string
 * "SELECTED" with a green background, and the form-level sheet lists, project data, projectRoot
 * and revision flags are shared throughout.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using PELTELIN.CADD.Common;
using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Civil3D.Connector;

namespace SheetSetOrganizer
{
    public partial class MainMenu : Form
    {
        // The members and properties are declared once, in MainMenu.cs (this file's copies of them are merged there).

        #region Project Save Changes Back Functions
        private bool SaveChanges()
        {
            // Button1 (Yes) is the default, so pressing Enter starts the save.
            DialogResult iAnswer = MessageBox.Show("Save changes back to AutoCAD Civil 3D?", "Save Changes",
                 MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);

            if (iAnswer == DialogResult.Yes)
            {
                // Repaints the form so the closed message box does not stay drawn over it during
                // the long work that follows.
                this.Refresh();

                ProjectValidator pv = new ProjectValidator();
                // Validation runs on the whole master list before any connection is opened; a
                // non-empty result skips all writing and opens the report instead.
                List<SheetSetOrganizerCore.ValidationErrorReportData> errorList = pv.ValidateBeforeSaving(masterSheetDataList);

                if (errorList.Count == 0)
                {
                    try
                    {
                        // The using block disposes the connector when the block ends, including
                        // when a save step throws and control jumps to the catch below.
                        using (ECSOAutoCADConnector acadConnector = new ECSOAutoCADConnector(Properties.Settings.Default.ShowLayoutTabs))
                        {
                            // Checked before anything is started, so a running session ends the
                            // save with false before any change is written.
                            if (acadConnector.IsAutoCADAlreadyRunning())
                            {
                                MessageBox.Show("Running instance of AutoCAD Detected!\n\nYou must exit your existing AutoCAD Civil 3D session before you can continue.\n\nPlease save your work, shutdown AutoCAD, and try again.",
                                    "Running Instance Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                return false;
                            }

                            // The platform string picks the start method; for any value other than
                            // these two, neither start method is called and the save calls still
                            // run.
                            if (PELTELINAutoCADEnvironment.CADDPlatform == "Civil3D")
                                acadConnector.StartAutoCADCivil3D();
                            else if (PELTELINAutoCADEnvironment.CADDPlatform == "AutoCAD")
                                acadConnector.StartAutoCAD();

                            //Save Changes to subset groups first
                            acadConnector.SaveSheetSubsetChanges(masterProjectData);

                            //Then save sheet data changes
                            foreach (ECSO_SheetData sheetData in masterSheetDataList)
                            {
                                // Every sheet's original component name is set to its current name
                                // before the sheet data is written, so after the save the two
                                // names match for all sheets.
                                sheetData.OriginalComponentName = sheetData.ComponentName;
                            }
                            acadConnector.SaveSheetDataChanges(masterProjectData);
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any exception from connecting, starting or either save call ends here;
                        // the revision, key and grid updates below are then skipped and the method
                        // returns false.
                        MessageBox.Show("Unable to Save changes back to AutoCAD Civil 3D" +
                            "\n\nError: " + ex.Message +
                            "\n\nPlease check Log File for further details.", "Save Changes", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return false;
                    }

                    //if the revision is the current one then mark it complete
                    if (isActiveRevision)
                    {
                        // Closing an active revision raises the highest number by one and keeps
                        // the next-available number one above it, e.g. 2 becomes 3 and the next
                        // available becomes 4.
                        masterProjectData.HighestRevisionNumber++;
                        nextAvailableRevisionNumber = masterProjectData.HighestRevisionNumber + 1;
                        isRevisedProject = true;
                        isActiveRevision = false;
                        // The label shows only for a positive revision number; if the incremented
                        // value is still 0 or below, it is cleared and hidden as it is when a
                        // project closes.
                        if (masterProjectData.HighestRevisionNumber > 0)
                        {
                            lblCurrentRevision.Text = "Current Revision #: " + masterProjectData.HighestRevisionNumber;
                            lblCurrentRevision.Show();
                            lblCurrentRevision.Enabled = true;
                        }
                        else
                        {
                            lblCurrentRevision.Text = "Current Revision #:";
                            lblCurrentRevision.Hide();
                            lblCurrentRevision.Enabled = false;
                        }
                    }

                    //Update the ManifestXML File Composite keys to correspond with the
                    //new Sheet positions after moving or deleting sheets
                    UpdateProjectCompositeKeys();

                    //Refresh the sheets table to reflect the changes that were just saved
                    PopulateSheetsDataGridView();

                    //Disable the save changes control options
                    btnSaveChanges.Enabled = false;
                    saveChangesToolStripMenuItem.Enabled = false;

                    // A successful save shows this success message here; callers show none.
                    MessageBox.Show("Changes Successfully Saved back to AutoCAD Civil 3D!", "Save Changes", MessageBoxButtons.OK, MessageBoxIcon.Information);                

                }
                else
                {
                    // The report form is modeless, so the user can keep it open beside the main
                    // form while fixing the listed errors.
                    ReportViewerForm reportForm = new ReportViewerForm(errorList);
                    reportForm.Show();
                    return false;
                }
            }
            // This line is also reached when the user answers No, so a declined save counts as
            // success and callers continue.
            return true;
        }
        /// <summary>
        /// Returns true only when unsaved sheets exist and the user chose to save; plot handlers
        /// then return without plotting, and the user must pick the plot command again. The result
        /// of SaveChanges itself is not checked here.
        /// </summary>
        private bool SaveChangesBeforePlotting()
        {
            if (ContainsUnsavedChanges())
            {
                DialogResult iAnswer = MessageBox.Show("Warning: Unsaved Changes Found!\n\nThis Project contains Sheet changes that have not been saved back to AutoCAD Civil 3D." +
                "\n\nPlease click \"Yes\" to Save changes or \"No\" to Plot files without saving." +
                "\n\nSave Changes?", "Save Changes",
                     MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);

                // Choosing No returns false, so the caller plots the files as they are without
                // saving.
                if (iAnswer == DialogResult.Yes)
                {
                    SaveChanges();
                    return true; //Signal to stop execution until user recalls the initiating function
                }
            }
            return false;
        }

        #endregion

        #region Project Control Functions

        /// <summary>
        /// A single sheet with NeedsSaving set is enough; an empty master list counts as having no
        /// unsaved changes.
        /// </summary>
        private bool ContainsUnsavedChanges()
        {
            foreach (ECSO_SheetData sheetData in masterSheetDataList)
            {
                if (sheetData.NeedsSaving) return true;
            }
            return false;
        }

        /// <summary>
        /// Creates the MRU Projects List and Adds them to the File MenuStrip
        /// </summary>
        private void CreateMRUProjectsList()
        {
            // The items are cleared on every call, so rebuilding the list each time the File menu
            // opens does not add duplicates.
            recentProjectsToolStripMenuItem.DropDownItems.Clear();
            
            List<String> mruList = mruManager.GetMRUProjectsList();
            if (mruList.Count == 0)
            {
                // An empty list disables the submenu, and UpdateMRUList is not called in that
                // case.
                recentProjectsToolStripMenuItem.Enabled = false;
            }
            else
            {
                recentProjectsToolStripMenuItem.Enabled = true;
                foreach (String mruProject in mruList)
                {
                    recentProjectsToolStripMenuItem.DropDownItems.Add(mruProject);
                }
                // Runs after the items are added, so the menu shows the list as it was fetched,
                // before this refresh of the current project's entry.
                UpdateMRUList();
            }
        }
        /// <summary>
        /// Update MRU List, if project exists then update the time stamp
        /// otherwise delete the project from the list
        /// </summary>
        private void UpdateMRUList()
        {
            if (Directory.Exists(projectRoot)) mruManager.AddEntry(projectRoot);
            else mruManager.RemoveEntry(projectRoot);
        }

        /// <summary>
        /// Returns false only when the user chose to save and the save failed or was refused;
        /// choosing No discards the changes and closes anyway.
        /// </summary>
        private bool CloseProject()
        {
            //Check For Unsaved Changes
            if (ContainsUnsavedChanges())
            {
                DialogResult iAnswer = MessageBox.Show("Warning: Unsaved Changes Found!\n\nThis Project contains changes that have not been saved back to AutoCAD Civil 3D." +
                "\n\nPlease click \"Yes\" to save before closing or \"No\" to close the Project without saving." +
                "\n\nSave Changes?", "Close Project",
                     MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);

                if (iAnswer == DialogResult.Yes)
                {
                    bool saveChangesDone = SaveChanges();
                    if (!saveChangesDone)
                        return false;
                }
            }
            // Clears every view and then the data lists the views show, so no control is left
            // holding entries from the closed project.
            listViewDSTFiles.Items.Clear();
            treeViewComponents.Nodes.Clear();
            // Binding an empty list drops the old binding without leaving the grid bound to the
            // lists that are cleared just below.
            if (dataGridViewSheets.Rows.Count > 0)
            {
                //Remove any pre-existing bindings
                this.dataGridViewSheets.DataSource = new List<ECSO_SheetData>();
                this.dataGridViewSheets.Refresh();
            }

            // Clears the sheet lists, the project's sheet set list and the manifest's foreign
            // sheets, while the project object and manifest object themselves stay in place.
            masterSheetDataList.Clear();
            cutSheetsDataList.Clear();
            masterProjectData.SheetSetDataList.Clear();
            ssoManifestXMLData.ForeignSheets.ForeignSheetsList.Clear();

            //Update controls
            projectRoot = "";

            lblSheetDisplayedTotal.Text = "Sheets Displayed: ";
            lblSheetsSelectedTotal.Text = "Sheets Selected: ";
            toolStripStatusLabel1.Text = "";
            lblCurrentRevision.Text = "Current Revision #:";

            lblCurrentRevision.Hide();
            lblCurrentRevision.Enabled = false;

            // Everything is disabled first and then the default controls are enabled again, so the
            // form ends in its no-project state whatever was enabled before.
            DisableProjectLoadedControls();
            DisableSheetDisplayControls();
            DisableAllFormControls();
            EnableDefaultFormControls();

            return true;
        }
        #endregion

        #region Event Handler Functions

        /// <summary>
        /// Rebuilding on each opening keeps the recent list in step with entries added or removed
        /// since the menu was last shown.
        /// </summary>
        private void fileToolStripMenuItem_DropDownOpening(object sender, EventArgs e)
        {
            //Clear and recreate the MRU List items
            CreateMRUProjectsList();
        }
        private void projectToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenProject();
        }
        private void closeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CloseProject();
        }
        /// <summary>
        /// A false return shows this generic error as well, so a refused or failed save can show
        /// two messages: the one from SaveChanges and this one.
        /// </summary>
        private void saveChangesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (!SaveChanges())
                    MessageBox.Show("Unable to Save Changes back to AutoCAD Civil 3D!"
                    + "\n\nPlease check Log File for further details.", "Save Changes", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to Save Changes back to AutoCAD Civil 3D!"
                    + "\n\nError Message: " + ex.Message, "Save Changes", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Both drop-downs are closed and the form repainted before the project loads, so the open
        /// menus are not left drawn over the form while it works.
        /// </summary>
        private void recentProjectsToolStripMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            this.recentProjectsToolStripMenuItem.DropDown.Close();
            this.fileToolStripMenuItem.DropDown.Close();
            this.Refresh();

            // The item's text is the project path added in CreateMRUProjectsList, and it is passed
            // on as the path to open.
            OpenRecentProject(e.ClickedItem.ToString());
        }
        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        //Plot menu items
        private void allSheetsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // A true result means the user chose to save, so plotting is skipped until the user
            // picks the command again.
            if (SaveChangesBeforePlotting()) return; //exit and recall entrace function if user selects
                                                     //yes to save changes
            PlotAllSheets();
        }
        private void plotMissingFilesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (SaveChangesBeforePlotting()) return; //exit and recall entrace function if user selects
                                                     //yes to save changes
            PlotMissingSheets();
        }
        private void allOutofDateSheetsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (SaveChangesBeforePlotting()) return; //exit and recall entrace function if user selects
                                                     //yes to save changes
            PlotOutOfDateSheets();
        }
        private void sheetsBySheetSetToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (SaveChangesBeforePlotting()) return; //exit and recall entrace function if user selects
                                                     //yes to save changes
            SheetSetSelectionForm ssSelectionForm = new SheetSetSelectionForm(masterProjectData.SheetSetDataList);
            ssSelectionForm.Show();
        }

        //Project Files Menu Items
        private void createSheetIndexHTMLToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CreateSheetNdxHTMLFile();
        }
        private void createProjectIndexXMLToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CreateProjectIndexXMLFile();
        }
        private void createProjectPDFToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CreateProjectPDFFile();
        }

        //Revisions Menu Item Subitems
        private void createRevisionSheetNDXhtmToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CreateRevisionSheetNDX();  
        }
        private void createRevisionProjectpdfToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CreateRevisionProjectPDF();
        }
        private void createRevisionpdfToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CreateRevisionPDF();
        }

        //View Menu Items
        private void viewSheetIndexHTMLToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ViewSheetIndexHTML();
        }
        private void viewProjectPDFDocumentToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ViewProjectPDF();
        }
        private void viewRevisionSheetNDXReportToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ViewRevSheetIndexHTML();
        }
        private void viewRevisionProjectpdfDocumentToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ViewRevProjectPDF();
        }
        private void viewRevisionPDFToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ViewRevisionPDF();
        }
        /// <summary>
        /// Opens the log file with whatever program is registered for its type; a missing file or
        /// missing association is reported as a warning and nothing else happens.
        /// </summary>
        private void errorLogToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // The folder comes from LocalApplicationData, whatever the variable name says, and
                // the fixed subfolders are added to it.
                string roaming_AppDataFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
                string configPath = roaming_AppDataFolder + "\\PELTELIN\\SheetSetOrganizer\\";
                System.Diagnostics.Process.Start(configPath + "SheetSetOrganizerLogFile.txt");
            }
            catch (System.ComponentModel.Win32Exception ex)
            {
                // Win32Exception is what Process.Start raises when the file cannot be opened; the
                // general catch shows the same message for every other error.
                MessageBox.Show("Unable to access Log file!\n\nError Message: " + ex.Message, "View Log File", 
                    MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to access Log file!\n\nError Message: " + ex.Message, "View Log File",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            }
        }

        //Tools Menu Items
        private void refreshToolStripMenuItem_Click(object sender, EventArgs e)
        {
            PopulateSheetsDataGridView();
        }
        private void importForeignSheetsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Cancelling the dialog leaves this list empty, and the import form is then never
            // shown.
            List<SSOManifestXMLData.ForeignSheetXMLData> foreignSheetsList = new List<SSOManifestXMLData.ForeignSheetXMLData>();
            openForeignFilesDialog.InitialDirectory = projectRoot;
            if (openForeignFilesDialog.ShowDialog() == DialogResult.OK)
            {
                // Sheet numbers follow the dialog's file order starting at 1, e.g. three files get
                // "1", "2" and "3".
                int i = 1;
                foreach (string fileName in openForeignFilesDialog.FileNames)
                {
                    // The path is uppercased so the project root can be replaced without regard to
                    // case.
                    string upperFilePath = fileName.ToUpper();
                    SSOManifestXMLData.ForeignSheetXMLData fsData = new SSOManifestXMLData.ForeignSheetXMLData();
                    fsData.SheetNumber = i.ToString();
                    // Makes the path relative to the project root, e.g. root C:\Proj and file
                    // C:\Proj\A\x.pdf give ".\A\X.PDF"; a file outside the root keeps its full
                    // uppercase path.
                    fsData.FilePath = upperFilePath.Replace(projectRoot.ToUpper(), ".");
                    fsData.CreateDate = File.GetCreationTime(fileName);
                    fsData.ModifiedDate = File.GetLastWriteTime(fileName);
                    // Every imported file gets the same fixed component id and name here.
                    fsData.ComponentRefId = "99";
                    fsData.ComponentName = "Unknown";
                    foreignSheetsList.Add(fsData);
                    i++;
                }
            }
            if (foreignSheetsList.Count > 0)
            {
                ImportForeignSheetsForm ifSheetsForm = new ImportForeignSheetsForm(foreignSheetsList);
                // Modal, so the handler does not return until the import form is closed.
                ifSheetsForm.ShowDialog();
            }
        }
        private void editForeignSheetsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // With no foreign sheets the editor is not opened and nothing is shown to the user.
            if (ssoManifestXMLData.ForeignSheets.ForeignSheetsList.Count > 0)
            {
                // The editor gets the manifest's live list, so edits made there act on the project
                // data directly.
                ForeignSheetsEditorForm fsEditor = new ForeignSheetsEditorForm(ssoManifestXMLData.ForeignSheets.ForeignSheetsList);
                fsEditor.ShowDialog();
            }
        }

        //Validation Menu Items
        private void allSheetsReportToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Reports on the master list as it stands, with no recalculation or sort first.
            ReportViewerForm reportForm = new ReportViewerForm(masterSheetDataList, "All Sheets Report");
            reportForm.Show();
        }
        private void missingPlotFilesReportToolStripMenuItem_Click(object sender, EventArgs e)
        {
            List<ECSO_SheetData> missingSheetsData = new List<ECSO_SheetData>();
            foreach (ECSO_SheetData sheetData in masterSheetDataList)
            {
                // The plot file's full path is its stored path plus extension; every sheet whose
                // plot file does not exist is listed, foreign sheets included.
                String plotFilePath = sheetData.PlotFilePath + sheetData.PlotFileExtension;
                if (!File.Exists(plotFilePath))
                {
                    missingSheetsData.Add(sheetData);
                }
            }
            ReportViewerForm repFrm = new ReportViewerForm(missingSheetsData, "Missing Plot Files Report");
            repFrm.Show();
        }
        private void outOfDatePlotFilesReportToolStripMenuItem_Click(object sender, EventArgs e)
        {
            List<ECSO_SheetData> outofdateSheetsData = new List<ECSO_SheetData>();
            foreach (ECSO_SheetData sheetData in masterSheetDataList)
            {
                String plotFilePath = sheetData.PlotFilePath + sheetData.PlotFileExtension;
                // Foreign sheets and sheets with no plot file are skipped, so this report covers
                // only plotted drawings.
                if (!sheetData.IsForeignSheet && File.Exists(plotFilePath))
                {
                    // For a drawing file that does not exist, File.GetLastWriteTime returns a date
                    // in 1601, which is never later than the plot file's time, so such a sheet is
                    // not listed.
                    DateTime dxgLastWriteDate = File.GetLastWriteTime(sheetData.DwgFilePath);
                    DateTime plotLastWriteDate = File.GetLastWriteTime(plotFilePath);
                    // A sheet is out of date only when its drawing was written strictly after its
                    // plot file; equal times do not count.
                    if (dxgLastWriteDate.CompareTo(plotLastWriteDate) > 0)
                    {
                        outofdateSheetsData.Add(sheetData);
                    }
                }
            }
            ReportViewerForm repFrm = new ReportViewerForm(outofdateSheetsData, "Out-of-Date Plot Files Report");
            repFrm.Show();
        }
        private void validatePlotFilesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Order codes are recalculated and the master list re-sorted before validating, so the
            // checks see the current sheet order; the three validate handlers differ only in the
            // validator method and the messages.
            ReCalculateSheetOrderCodes(masterSheetDataList);
            masterSheetDataList.Sort();

            ProjectValidator pv = new ProjectValidator();
            // An empty error list means success; otherwise the errors open in a modeless report
            // form.
            List<SheetSetOrganizerCore.ValidationErrorReportData> errorList = pv.ValidateBeforePlotting(masterSheetDataList);
            if (errorList.Count == 0)
            {
                try
                {
                    MessageBox.Show("Plot Files Successfully Validated!\n", "Validate Plot Files", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Error Message:\n" + ex.Message.ToString(), "Validate Plot Files", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                ReportViewerForm reportForm = new ReportViewerForm(errorList);
                reportForm.Show();
            }
        }
        private void validateProjectFilesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ReCalculateSheetOrderCodes(masterSheetDataList);
            masterSheetDataList.Sort();

            ProjectValidator pv = new ProjectValidator();
            List<SheetSetOrganizerCore.ValidationErrorReportData> errorList = pv.ValidateBeforeFileCreation(masterSheetDataList);
            if (errorList.Count == 0)
            {
                try
                {
                    MessageBox.Show("Project Files Successfully Validated!\n", "Validate Project Files", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Error Message:\n" + ex.Message.ToString(), "Validate Project Files", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                ReportViewerForm reportForm = new ReportViewerForm(errorList);
                reportForm.Show();
            }
        }
        private void validateSheetChangesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ReCalculateSheetOrderCodes(masterSheetDataList);
            masterSheetDataList.Sort();

            ProjectValidator pv = new ProjectValidator();
            // Uses the same pre-save checks as SaveChanges, so a pass here means those checks will
            // also pass at save time if nothing changes in between.
            List<SheetSetOrganizerCore.ValidationErrorReportData> errorList = pv.ValidateBeforeSaving(masterSheetDataList);
            if (errorList.Count == 0)
            {
                try
                {
                    MessageBox.Show("Sheet Changes Successfully Validated!\n", "Validate Sheet Changes", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Error Message:\n" + ex.Message.ToString(), "Validate Sheet Changes", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                ReportViewerForm reportForm = new ReportViewerForm(errorList);
                reportForm.Show();
            }
        }

        //Settings Menu Items and SubItems

        private void userSettingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Modal; the dialog result is kept in a local variable and not used further.
            UserSettingsForm useroptsForm = new UserSettingsForm();
            DialogResult iAnswer = useroptsForm.ShowDialog();            
        }

        //Help Menu Items

        private void legendToolStripMenuItem_Click(object sender, EventArgs e)
        {
            LegendForm lForm = new LegendForm();
            lForm.Show();
        }
        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            AboutBox abBox = new AboutBox();
            abBox.Show();
        }

        private void settingsToolStripMenuItem_Popup(object sender, EventArgs e)
        {
            // For each control the toolbar manager holds, builds a menu item with the toolbar's
            // title and a check mark that follows its visibility, wired to menuViewToolbars_Click.
            foreach (Control control in toolBarManager.GetControls())
            {
                ToolBarDockHolder toolbar = toolBarManager.GetHolder(control);
                MenuItem toolbarItem = new MenuItem(toolbar.ToolbarTitle, new EventHandler(menuViewToolbars_Click));
                toolbarItem.Checked = toolbar.Visible;
            }
        }
        private void menuViewToolbars_Click(object sender, EventArgs e)
        {
            // The toolbar is looked up by this fixed title, whichever item raised the click.
            string toolbarName = "Menu Bar";
            ToolBarDockHolder toolbar = toolBarManager.GetHolder(toolbarName);
            // Flips the holder's control between shown and hidden.
            toolBarManager.ShowControl(toolbar.Control, !(toolbar.Control.Visible));

            // The check mark follows the visibility of toolBar after the toggle.
            if (toolBar.Visible)
            {
                menuViewToolbars.Checked = true;
            }
            else
            {
                menuViewToolbars.Checked = false;
            }
        }

        private void toolBar_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
        {
            // Buttons are matched by position in the toolbar, so adding, removing or reordering
            // buttons changes which action each one runs; positions above 7 run nothing.
            switch (toolBar.Buttons.IndexOf(e.Button))
            {
                case 0:
                    OpenProject();
                    break;
                case 1:
                    ToolbarSaveSheetChanges();
                    break;
                case 2:
                    ToolbarPlotAllSheets();
                    break;
                case 3:
                    ToolbarCreateSheetNDX();
                    break;
                case 4:
                    ToolbarCreateProjectIndexXML();
                    break;
                case 5:
                    ToolbarCreateProjectPDF();
                    break;
                case 6:
                    ToolbarImportForeignSheets();
                    break;
                case 7:
                    ToolbarUnplottedSheets();
                    break;
            }
        }
        private void ToolbarSaveSheetChanges()
        {
        }
        private void ToolbarPlotAllSheets()
        {
        }
        private void ToolbarCreateSheetNDX()
        {
            CreateSheetNdxHTMLFile();
        }
        private void ToolbarCreateProjectIndexXML()
        {
            CreateProjectIndexXMLFile();
        }
        private void ToolbarCreateProjectPDF()
        {
            CreateProjectPDFFile();
        }
        /// <summary>
        /// Unlike the menu import, sheet numbers start at 1 through an increment at the top of the
        /// loop, and each file keeps its full path as selected, neither uppercased nor made
        /// relative to the project root.
        /// </summary>
        private void ToolbarImportForeignSheets()
        {
            List<SSOManifestXMLData.ForeignSheetXMLData> foreignSheetsList = new List<SSOManifestXMLData.ForeignSheetXMLData>();
            openForeignFilesDialog.InitialDirectory = projectRoot;
            if (openForeignFilesDialog.ShowDialog() == DialogResult.OK)
            {
                int i = 0;
                foreach (String fileName in openForeignFilesDialog.FileNames)
                {
                    i++;
                    SSOManifestXMLData.ForeignSheetXMLData fsData = new SSOManifestXMLData.ForeignSheetXMLData();
                    fsData.SheetNumber = i.ToString();
                    fsData.FilePath = fileName;
                    fsData.CreateDate = File.GetCreationTime(fileName);
                    fsData.ModifiedDate = File.GetLastWriteTime(fileName);
                    fsData.ComponentRefId = "99";
                    fsData.ComponentName = "Unknown";
                    foreignSheetsList.Add(fsData);
                }
            }
            if (foreignSheetsList.Count > 0)
            {
                ImportForeignSheetsForm ifSheetsForm = new ImportForeignSheetsForm(foreignSheetsList);
                ifSheetsForm.ShowDialog();
            }
        }
        /// <summary>
        /// Builds the same missing-plot-file report as the menu handler, foreign sheets included.
        /// </summary>
        private void ToolbarUnplottedSheets()
        {
            List<ECSO_SheetData> missingSheetsData = new List<ECSO_SheetData>();
            foreach (ECSO_SheetData sheetData in masterSheetDataList)
            {
                String plotFilePath = sheetData.PlotFilePath + sheetData.PlotFileExtension;
                if (!File.Exists(plotFilePath))
                {
                    missingSheetsData.Add(sheetData);
                }
            }
            ReportViewerForm repFrm = new ReportViewerForm(missingSheetsData, "Missing Plot Files Report");
            repFrm.Show();
        }
        #endregion

        #region User Control Events

        /// <summary>
        /// Fires whenever a checkbox is checked/unchecked in the listview, marks the item,
        /// updates the component tree view images and then calls PopulateSheetsDataGridView.
        /// </summary>
        private void listViewDSTFiles_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            ListViewItem item = e.Item;
            if (item.Checked)
            {
                // The "SELECTED" tag is the selection marker used for both list items and tree
                // nodes in this file; unchecking resets it to an empty string, not to null.
                item.Tag = "SELECTED";
                item.BackColor = Color.LightGreen;
            }
            else
            {
                item.Tag = "";
                item.BackColor = Color.Empty;
            }
            // Runs on every check change, so checking several items repopulates the grid once for
            // each item.
            UpdateComponentsTreeViewImages();
            PopulateSheetsDataGridView();
        }
        /// <summary>
        /// Clears the tree's own selection right after it is made, so selection shows only through
        /// the tags and colours set in the mouse-click handler.
        /// </summary>
        private void treeViewComponents_AfterSelect(object sender, TreeViewEventArgs e)
        {
            TreeNode node = e.Node;
            if (node.IsSelected)
            {
                TreeView treeView = (TreeView)sender;
                treeView.SelectedNode = null;
            }
        }
        private void treeViewComponments_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            TreeNode node = e.Node;
            // A top-level node toggles on its own tag, and all of its children are set to match
            // the parent's new state, whatever each child held before; the parent's background is
            // not changed.
            if (node.Level <= 0) // level 0 represents Parent Component Nodes
            {
                // A null tag and an empty tag both count as unselected, so the first click on a
                // fresh node selects it.
                if (node.Tag == null || node.Tag.ToString() == "")
                {
                    node.Tag = "SELECTED";
                    foreach (TreeNode childnode in node.Nodes)
                    {
                        childnode.Tag = "SELECTED";
                        childnode.BackColor = Color.LightGreen;
                    }
                }
                else
                {
                    node.Tag = "";
                    foreach (TreeNode childnode in node.Nodes)
                    {
                        childnode.Tag = "";
                        childnode.BackColor = SystemColors.Window;
                    }
                }
            }
            else
            {
                // A child node toggles on its own; this does not change its parent's tag, so
                // parent and children can end up out of step.
                if (node.Tag == null || node.Tag.ToString() == "")
                {
                    node.Tag = "SELECTED";
                    node.BackColor = Color.LightGreen;
                }
                else
                {
                    node.Tag = "";
                    node.BackColor = SystemColors.Window;
                }
            }
            // Called after every click on any node, whether or not the click changed a selection.
            PopulateSheetsDataGridView();
        }
        private void contextMenuStrip1_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Rows are checked in selection order: the first signed row disables obsolete-marking
            // and renumbering and ends the loop, leaving the strip's enabled state as it was. The
            // first obsolete row disables the whole strip and ends the loop. With no selected
            // rows, none of these items change.
            foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
            {
                if ((bool)row.Cells["Signed"].Value)
                {
                    markAsObsoleteToolStripMenuItem.Enabled = false;
                    reNumberSheetsToolStripMenuItem.Enabled = false;
                    break;
                }
                markAsObsoleteToolStripMenuItem.Enabled = true;
                reNumberSheetsToolStripMenuItem.Enabled = true;

                if ((bool)row.Cells["MarkedAsObsolete"].Value)
                {
                    contextMenuStrip1.Enabled = false;
                    break;
                }
                contextMenuStrip1.Enabled = true;
            }
            // Runs whatever the loop decided, so the edit-cells list is rebuilt on every opening.
            PopulateEditCellsDropDown();
        }
        
        //Form ContextMenuStrip
        private void revisionsToolStripMenuItem_DropDownOpening(object sender, EventArgs e)
        {
            // Both items start disabled, and the checks below enable them from the two revision
            // flags: neither set enables only Create, revised without an active revision enables
            // both, and an active revision enables only Add.
            createNewRevisionToolStripMenuItem.Enabled = false;
            addToCurrentRevisionToolStripMenuItem.Enabled = false;

            //If there is no current revision and the project isn't a revised one yet.
            if (!isRevisedProject && !isActiveRevision)
            {
                createNewRevisionToolStripMenuItem.Enabled = true;
            }
            //If the project already has some revisions and there isn't a current revision
            //allow user to create new revision or to add sheets to an existing revision.
            if (isRevisedProject && !isActiveRevision)
            {
                createNewRevisionToolStripMenuItem.Enabled = true;
                addToCurrentRevisionToolStripMenuItem.Enabled = true;
            }

            //If there is a current revision, then allow the user to add selected sheets to the revision.
            if (isActiveRevision)
            {
                addToCurrentRevisionToolStripMenuItem.Enabled = true;
            }                  
        }

        //Datagridview ContextMenuStrip
        private void editSelectedSheetsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Does nothing unless the grid has at least one sheet selected.
            if (SheetSetOrganizerUtilities.SheetsSelected(dataGridViewSheets))
            {
                OpenSheetEditForm();    // bring up the Sheets Edit Properties form
            }
        }
        private void editSelectedCellsToolStripMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            if (SheetSetOrganizerUtilities.SheetsSelected(dataGridViewSheets))
            {
                // The clicked item's text names the column to edit.
                EditSelectedCells(e.ClickedItem.ToString());
            }
        }
        private void reNumberSheetsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Any exception while renumbering is shown to the user here and not passed further up.
            try
            {
                RenumberSelectedSheets();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: Unable to Re-Number Selected Sheets!\n\nMessage: " + ex.Message,
                    "Re-Number Selected Sheets", MessageBoxButtons.OK);
            }
        }

        private void moveUpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Works only when exactly one row is selected; the row's bound item is the sheet
            // object searched for in the master list.
            if (SheetSetOrganizerUtilities.SingleSheetSelected(dataGridViewSheets))
            {
                DataGridViewRow row = dataGridViewSheets.SelectedRows[0];
                ECSO_SheetData selectedSheetData = (ECSO_SheetData)row.DataBoundItem;
                // Both counters start at -1, so a sheet not found leaves foundposition at -1, and
                // the first sheet has 0; neither passes the check below, so nothing moves.
                int counter = -1;
                int foundposition = -1;
                foreach (ECSO_SheetData sheetData in masterSheetDataList)
                {
                    counter++;
                    if (sheetData.Equals(selectedSheetData))
                    {
                        foundposition = counter;
                        break;
                    }
                }
                if (foundposition > 0 && foundposition < masterSheetDataList.Count)
                {
                    ECSO_SheetData prevSheetData = masterSheetDataList.ElementAt(foundposition - 1);
                    // A sheet can only swap with a neighbour in the same component; a different
                    // component stops the move with a warning and leaves the list unchanged.
                    if (selectedSheetData.ComponentName != prevSheetData.ComponentName)
                    {
                        DialogResult iAnswer = MessageBox.Show("Warning: Previous Sheet's Component does Not match selected Sheet's Component!" 
                            + "\n\nSheets can Not be moved outside of their current Component."
                            + "\n\nIf this is your desired intent, please change the Sheet's Component first and try again.",
                            "Re-Order Sheets (Move Up)", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                    // Removing at the found index and inserting one place earlier swaps the sheet
                    // with the one before it, e.g. A,B,C with B selected becomes B,A,C.
                    masterSheetDataList.RemoveAt(foundposition);
                    masterSheetDataList.Insert(foundposition - 1, selectedSheetData);
                    // Marks that the order was set by hand, then recalculates the order codes from
                    // the new list positions before both lists are sorted.
                    manualSortOrder = true;
                    ReCalculateSheetOrderCodes(masterSheetDataList);
                    masterSheetDataList.Sort();
                    // The grid's data source is cast back to the list it is bound to and sorted in
                    // place, so the visible rows follow the new order.
                    List<ECSO_SheetData> displayedSheetDataList = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
                    displayedSheetDataList.Sort();
                    dataGridViewSheets.ClearSelection();
                    dataGridViewSheets.Refresh();
                    // The grid rows follow the displayed list, so the moved sheet's position in
                    // that list after the sort is the row to select, even when rows are filtered.
                    int newIndex = displayedSheetDataList.IndexOf(selectedSheetData);
                    dataGridViewSheets.Rows[newIndex].Selected = true;
                }
            }
        }

        #endregion
    }
    
}
