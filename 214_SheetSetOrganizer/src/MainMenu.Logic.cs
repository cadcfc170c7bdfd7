using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Diagnostics;
using Microsoft.Win32;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Civil3D.Connector;

namespace SheetSetOrganizer
{
    // The half of MainMenu that held the sheet grid, components tree, selection, editing, renumbering, plotting and
    // project PDF logic (absent from this part), written from the newer organizer's copies of the same members
    // (215_SheetSetOrganizerCore's MainMenu), joined to this part's members and to the out-of-process connector.
    public partial class MainMenu
    {
        // The plot device and paper of the project PDF and plots.
        private static readonly string PlotDeviceName = "FDOTPDF.pc3";
        private static readonly string MediaName = "ANSI_B_(11.00_x_17.00_Inches)";

        private ECSO_PlotData ConvertToPlotData(List<ECSO_SheetData> sheetsDataList)
        {
            ECSO_PlotData plotData = new ECSO_PlotData(PlotDeviceName,MediaName);
            ECSO_PlotSheetSetFileData plotSheetSetData = null;
            ECSO_PlotDrawingFileData plotDrawingFileData = null; 
            string prevSheetSetFilePath = "";
            string prevDwgFilePath = "";

            foreach (ECSO_SheetData sheetData in sheetsDataList)
            {
                // A new sheet set group starts whenever DstFilePath changes between consecutive
                // sheets. The input must already be sorted so that sheets from the same .dst and
                // drawing are next to each other; otherwise the same file turns up in several
                // groups.
                if (prevSheetSetFilePath == "" ||
                    sheetData.DstFilePath != prevSheetSetFilePath)
                {
                    // The pending drawing group must be closed into the old sheet set before a new
                    // set replaces plotSheetSetData; if it isn't, the drawing would end up in the
                    // wrong set.
                    if (plotDrawingFileData != null)
                    {
                        plotSheetSetData.PlotDrawingFileDataList.Add(plotDrawingFileData);
                        // This is cleared so the drawing check below doesn't add the same drawing
                        // group a second time.
                        plotDrawingFileData = null;
                    }
                    if (plotSheetSetData != null)
                    {
                        plotData.PlotSheetSetFileDataList.Add(plotSheetSetData);
                    }
                    plotSheetSetData = new ECSO_PlotSheetSetFileData(sheetData.DstFilePath);
                }
                // When the sheet set changes, prevDwgFilePath still holds the previous drawing. A
                // new drawing group is started when the path differs or when the reset above has
                // cleared the group, so two sets sharing one drawing path each get their own group.
                if (prevDwgFilePath == "" ||
                    plotDrawingFileData == null ||
                    sheetData.DwgFilePath != prevDwgFilePath)
                {
                    if (plotDrawingFileData != null)
                    {
                        plotSheetSetData.PlotDrawingFileDataList.Add(plotDrawingFileData);
                    }
                    plotDrawingFileData = new ECSO_PlotDrawingFileData(sheetData.DwgFilePath);
                }

                ECSO_PlotSheetData plotSheetData = new ECSO_PlotSheetData();
                    plotSheetData.SheetLayoutName = sheetData.SheetLayoutName;

                FileInfo dwgFileInfo = new FileInfo(sheetData.DwgFilePath);
                // Replace removes every occurrence of the extension text in the name, not just the
                // trailing one.
                string dwgFileNameWithoutExtension = dwgFileInfo.Name.Replace(dwgFileInfo.Extension, "");
                // The PDF name is "<drawing name>-<layout name>.pdf" in the project root.
                // CreateProjectPDFFile builds the same name to find these files, so both must stay
                // in step.
                plotSheetData.PlotFilePath = Path.Combine(projectRoot, dwgFileNameWithoutExtension + "-" + sheetData.SheetLayoutName + ".pdf");

                plotDrawingFileData.PlotSheetDataList.Add(plotSheetData);

                    prevDwgFilePath = sheetData.DwgFilePath;
                    prevSheetSetFilePath = sheetData.DstFilePath;
            }
            //Add last Item to the list
            if (plotDrawingFileData != null)
            {
                plotSheetSetData.PlotDrawingFileDataList.Add(plotDrawingFileData);
            }
            if (plotSheetSetData != null)
            {
                plotData.PlotSheetSetFileDataList.Add(plotSheetSetData);
            }

            return plotData;
        }

        private void CreateProjectPDFFile()
        {
            try
            {
                ProjectValidator pv = new ProjectValidator();
                List<SheetSetOrganizerCore.ValidationErrorReportData> validationErrors = pv.ValidateBeforeFileCreation(masterSheetDataList);

                if (validationErrors.Count == 0)
                {
                    //Validation Passed
                    List<string> dwgLayoutFiles = new List<string>();
                    // Sorting first means the merged Project.pdf follows the sheet order codes.
                    masterSheetDataList.Sort();

                    foreach (ECSO_SheetData sheetData in masterSheetDataList)
                    {
                        FileInfo dwgFileInfo = new FileInfo(sheetData.DwgFilePath);
                        string dwgFileNameWithoutExtension = dwgFileInfo.Name.Replace(dwgFileInfo.Extension, "");
                        dwgLayoutFiles.Add(Path.Combine(projectRoot, dwgFileNameWithoutExtension + "-" + sheetData.SheetLayoutName + ".pdf"));
                    }

                    // The separate PDFs are deleted only after a successful merge. If the merge
                    // throws, the catch below runs and they are kept.
                    PELTELIN.CADD.Reports.Core.Utilities.PDFUtilities.CreateProjectPDF(dwgLayoutFiles, projectRoot + "\\Project.pdf");

                    //Delete seperate file associated with each ss file.
                    foreach (string fileName in dwgLayoutFiles)
                    {
                        // File.Delete does not throw when a file is missing, but a locked file
                        // throws and skips the remaining deletions and the success message.
                        File.Delete(fileName);
                    }

                    MessageBox.Show("Project.pdf Successfully Created!","Create Project.pdf",MessageBoxButtons.OK, MessageBoxIcon.Information);

                }
                else
                {
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to Create Project.pdf!\n\nError Message: " + ex.Message, "Create Project.pdf", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

    private void EditSelectedCells(string ColumnHeaderText)
    {
      if (dataGridViewSheets.SelectedCells.Count < 1)
      {
        return;
      }

      var editCellForm = new CellEditForm(ColumnHeaderText + ":");
      DialogResult result = editCellForm.ShowDialog();
    }

    private void FormatObsoleteSheetRows()
    {
    }

        private void InitializeComponentsTreeView()
        {
            TreeNode projectNode = new TreeNode(projectRoot);
            projectNode.ImageIndex = 1;

            ComponentsXMLData defaultSheetComponents = PELTELIN.CADD.Common.Core.Utilities.GetDefaultSheetComponents();
            treeViewComponents.Nodes.Clear();

            foreach (PELTELIN.CADD.Common.ComponentsXMLData.ComponentData component in defaultSheetComponents.ComponentsList)
            {
                TreeNode componentNode = new TreeNode(component.ComponentName);
                projectNode.Nodes.Add(componentNode);
            }



            treeViewComponents.Nodes.Add(projectNode);

            treeViewComponents.TopNode.Expand();
            treeViewComponents.SelectedNode = treeViewComponents.TopNode;
        }

        private List<PlottedSheetsReportData> LoadPlottedSheetsReportData(ECSO_PlotData plotData,
                                                                    ECSO_PlotErrorData plotErrorData)
        {
            List<PlottedSheetsReportData> plottedSheetsReportDataList = new List<PlottedSheetsReportData>();
            foreach (ECSO_PlotSheetSetFileData plotSheetSetFileData in plotData.PlotSheetSetFileDataList)
            {
                string sheetSetFilePath = plotSheetSetFileData.SheetSetFilePath;
                foreach (ECSO_PlotDrawingFileData plotDrawingFileData in plotSheetSetFileData.PlotDrawingFileDataList)
                {
                    string drawingFilePath = plotDrawingFileData.DrawingFilePath;
                    foreach (ECSO_PlotSheetData plotSheetData in plotDrawingFileData.PlotSheetDataList)
                    {
                        //Validate whether Plotting Error Occurred
                        bool errorFound = false;
                        foreach (ECSO_PlotSheetErrorData plotSheetErrorData in plotErrorData.PlotSheetErrorDataList)
                        {
                            // The match is on layout name alone, so an error on one layout hides
                            // every sheet with the same layout name in other drawings or sets from
                            // the report.
                            if (plotSheetErrorData.SheetLayoutName == plotSheetData.SheetLayoutName)
                            {
                                //Plotting Errors found for this Sheet, don't include in report
                                errorFound = true;
                                break;
                            }
                        }
                        if (!errorFound)
                        {
                            //Plotting Errors Not found for this Sheet, include in report
                            PlottedSheetsReportData plottedSheetsReportData = new PlottedSheetsReportData();
                            plottedSheetsReportData.PlotDeviceName = plotData.PlotDeviceName;
                            plottedSheetsReportData.MediaName = plotData.MediaName;
                            plottedSheetsReportData.SheetSetFilePath = sheetSetFilePath;
                            plottedSheetsReportData.DrawingFilePath = drawingFilePath;
                            plottedSheetsReportData.SheetLayoutName = plotSheetData.SheetLayoutName;
                            plottedSheetsReportDataList.Add(plottedSheetsReportData);
                        }
                    }
                }
            }

            return plottedSheetsReportDataList;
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

    private void OpenSheetEditForm()
    {
      List<ECSO_SheetData> sheetDataList = new List<ECSO_SheetData>();
      DialogResult result = DialogResult.None;

      // This part's sheet editor takes one sheet or several (the newer organizer's single-sheet editor works on its
      // own window).
      if (dataGridViewSheets.SelectedRows.Count > 0)
      {
        foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
        {
          sheetDataList.Add((ECSO_SheetData)row.DataBoundItem);
        }
        var multiEditForm = new MultiEditForm(sheetDataList);
        result = multiEditForm.ShowDialog();
      }

      UpdatePlotFileChanges(result);
    }

        private void PlotAllSheets()
        {
            if (masterSheetDataList.Count > 0)
            {
                ValidateAndPlot(masterSheetDataList);
            }
            else
            {
                MessageBox.Show("No Sheets Found to Plot!", "Plot All Sheets", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private ECSO_PlotErrorData PlotFiles(ECSO_PlotData plotData)
        {
            ECSO_PlotErrorData plotErrorData = new ECSO_PlotErrorData();

            // The plots are made by the host, reached from outside it through the connector.
            using (ECSOAutoCADConnector acadConnector = new ECSOAutoCADConnector(Properties.Settings.Default.ShowLayoutTabs))
            {
                plotErrorData = acadConnector.PlotFiles(plotData, Properties.Settings.Default.PromptUser);
            }

            return plotErrorData;
        }

        private void PlotSheets(ECSO_PlotData plotData)
        {
            List<PlottedSheetsErrorReportData> plottedSheetsErrorReportDataList = new List<PlottedSheetsErrorReportData>();

            try
            {
                ECSO_PlotErrorData plotErrorData = PlotFiles(plotData);

                //Log any plotting Error Messages
                foreach (ECSO_PlotSheetErrorData plotSheetErrorData in plotErrorData.PlotSheetErrorDataList)
                {
                    PlottedSheetsErrorReportData plottedSheetsErrorReportData = new PlottedSheetsErrorReportData();
                    plottedSheetsErrorReportData.SheetSetFilePath = plotSheetErrorData.SheetSetFilePath;
                    plottedSheetsErrorReportData.DrawingFilePath = plotSheetErrorData.DrawingFilePath;
                    plottedSheetsErrorReportData.SheetLayoutName = plotSheetErrorData.SheetLayoutName;
                    plottedSheetsErrorReportData.ErrorMessage = plotSheetErrorData.ErrorMessage;
                    plottedSheetsErrorReportData.MessageString = plotSheetErrorData.MessageString;
                    plottedSheetsErrorReportData.PlotDeviceName = plotSheetErrorData.PlotDeviceName;
                    plottedSheetsErrorReportData.MediaName = plotSheetErrorData.MediaName;
                    plottedSheetsErrorReportDataList.Add(plottedSheetsErrorReportData);
                }
                PopulateSheetsDataGridView();
                List<PlottedSheetsReportData> plottedSheetsReportDataList = LoadPlottedSheetsReportData(plotData, plotErrorData);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message + "\n\nSource: " + ex.Source + "\n\nPlease check Log File for further details.", "Plot Sheets", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        public void PopulateEditCellsDropDown()
        {
            //Clear Edit Selected Cells Drop List
            editSelectedCellsToolStripMenuItem.DropDownItems.Clear();

            foreach (DataGridViewColumn dataGridViewColumn in dataGridViewSheets.Columns)
            {
                ListViewItem listViewItem = new ListViewItem(dataGridViewColumn.Name);
                listViewItem.Checked = false;

                // skipping all of these columns
                if (dataGridViewColumn.Name != "SheetOrder" 
				    && dataGridViewColumn.Name != "SheetNumber"
					&& dataGridViewColumn.Name != "SheetName"
				    && dataGridViewColumn.Name != "OriginalSheetNumber"
					&& dataGridViewColumn.Name != "OriginalSheetName"
				    && dataGridViewColumn.Name != "OriginalSheetTitle"
					&& dataGridViewColumn.Name != "OriginalComponentName"
				    && dataGridViewColumn.Name != "DstFilePath"
					&& dataGridViewColumn.Name != "DstCreateDate"
				    && dataGridViewColumn.Name != "DstModifiedDate"
					&& dataGridViewColumn.Name != "DwgFilePath"
				    && dataGridViewColumn.Name != "SheetLayoutName"
					)
				{
					if (dataGridViewColumn.Visible == true)
					{
						editSelectedCellsToolStripMenuItem.DropDownItems.Add(dataGridViewColumn.HeaderText);
					}
				}
            }
            foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
            {
                // A single read-only selected row is enough to disable every edit item.
                if (row.ReadOnly)
                {
                    foreach (ToolStripItem editSelectedItem in editSelectedCellsToolStripMenuItem.DropDownItems)
                    {
                        editSelectedItem.Enabled = false;
                    }
                    break;
                }
            }
        }

        public void PopulateSheetsDataGridView()
        {

            List<ECSO_SheetData> dataSource = new List<ECSO_SheetData>();

            List<string> checkedSheetSetList = new List<string>();

            foreach (ListViewItem item in listViewDSTFiles.CheckedItems)
            {
                foreach (ListViewItem.ListViewSubItem subItem in item.SubItems)
                {
                    if (subItem.Name == "DirectoryPath")
                    {
                        checkedSheetSetList.Add(subItem.Text);
                    }
                }
            }

            List<string> selectedComponentNodes = new List<string>();

            foreach (TreeNode projectNode in treeViewComponents.Nodes)
            {
                foreach (TreeNode componentNode in projectNode.Nodes)
                {
                    if (componentNode.Tag != null && componentNode.Tag.ToString() == "SELECTED")
                    {
                        selectedComponentNodes.Add(componentNode.Text);
                    }
                }
            }

            foreach (ECSO_SheetData sheetData in masterSheetDataList)
            {
                if (checkedSheetSetList.Contains(sheetData.DstFilePath))
                {
                    // If no component node is tagged, or the project root is tagged, every sheet
                    // in the checked sheet sets is shown.
                    if (selectedComponentNodes.Count > 0 && !selectedComponentNodes.Contains(projectRoot))
                    {
                        if (selectedComponentNodes.Contains(sheetData.ComponentName))
                        {
                            dataSource.Add(sheetData);
                        }
                    }
                    else
                    {
                        dataSource.Add(sheetData);
                    }
                }
            }
            dataSource.Sort();
				
            dataGridViewSheets.DataSource = dataSource;

            // This runs after DataSource is assigned, because the rows it formats exist only once
            // binding is done.
            FormatObsoleteSheetRows();
            dataGridViewSheets.ClearSelection();
            dataGridViewSheets.Refresh();
            dataGridViewSheets.Focus();

            //update Total Display Controls
            lblSheetDisplayedTotal.Text = "Sheets Displayed: " + dataGridViewSheets.Rows.Count.ToString();
            // ClearSelection above leaves this at zero.
            lblSheetsSelectedTotal.Text = "Sheets Selected: " + dataGridViewSheets.SelectedRows.Count.ToString();

            EnableSheetDisplayControls();

        }

        public void ReCalculateSheetOrderCodes(List<ECSO_SheetData> sheetDataList)
        {
        int sortOrder = 1;
            foreach (ECSO_SheetData sheetData in sheetDataList)
            {
                string sheetOrder = "0";
                string componentOrder = "";
                // Defaults to "1". Components whose sheet number starts with their own letter code
                // get "0", so within a component those sheets sort ahead of the others.
                string designSheetFlag = "1";
                string alphaPrefix = "";
                string numericPrefix = "";
                string alphaPostfix = "";
                string numericPostfix = "";
                string newSheetOrderCode = "";
				string sheetNumberResult = "";

                // A null sheet number is treated as empty, so the prefix checks and the split
                // below never see null.
                if (sheetData.SheetNumber != null)
                {
                sheetNumberResult = sheetData.SheetNumber;
                }
				
                switch (sheetData.ComponentName)
                {
                    case "Primary Component":
                        componentOrder = "00";
                        break;
                    case "Roadway Plans":
                        componentOrder = "01";
                        break;
                    case "Signing and Pavement Marking Plans":
                        if (sheetNumberResult.ToUpper().StartsWith("S"))
                            designSheetFlag = "0";
                        componentOrder = "02";
                        break;
                    case "Signalization Plans":
                        if (sheetNumberResult.ToUpper().StartsWith("T"))
                            designSheetFlag = "0";
                        componentOrder = "03";
                        break;
                    case "Intelligent Transportation System (ITS) Plans":
                        if (sheetNumberResult.ToUpper().StartsWith("IT"))
                            designSheetFlag = "0";
                        componentOrder = "04";
                        break;
                    case "Lighting Plans":
                        if (sheetNumberResult.ToUpper().StartsWith("L"))
                            designSheetFlag = "0";
                        componentOrder = "05";
                        break;
                    case "Landscape Plans":
                        // Landscape sheets starting with "LD" are marked here. Under "Lighting
                        // Plans" the "L" test would match "LD" numbers too, but each test only
                        // applies within its own component.
                        if (sheetNumberResult.ToUpper().StartsWith("LD"))
                            designSheetFlag = "0";
                        componentOrder = "06";
                        break;
                    case "Architectural Plans":
                        if (sheetNumberResult.ToUpper().StartsWith("A"))
                            designSheetFlag = "0";
                        componentOrder = "07";
                        break;
                    case "Structures Plans":
                        if (sheetNumberResult.ToUpper().StartsWith("B"))
                            designSheetFlag = "0";
                        componentOrder = "08";
                        break;
                    case "Utility Joint Participation Agreement Plans":
                        if (sheetNumberResult.ToUpper().StartsWith("U"))
                            designSheetFlag = "0";
                        componentOrder = "09";
                        break;
                    case "Right of Way Maps":
                        componentOrder = "10";
                        break;
                    case "Unknown":
                        componentOrder = "99";
                        break;
                    // Any component name not listed above, including null, falls into "99" and
                    // sorts after every known component.
                    default:
                        componentOrder = "99";
                        break;
                }
                // ComponentRefId receives the two-digit component order, not an identifier from
                // the sheet set. Rev_UpdatePlottedFileInfo uses it as the file name prefix.
                sheetData.ComponentRefId = componentOrder;


                //split on the dash
                int charIndex = sheetNumberResult.IndexOf("-");
                string prefix = "";
                string suffix = "";
                if (charIndex == -1)
                {
                    suffix = sheetNumberResult;
                }
                else
                {
                    prefix = sheetNumberResult.Substring(0, charIndex);
                    suffix = sheetNumberResult.Substring(charIndex + 1);
                }

                //process the prefix
                foreach (char prefixChar in prefix)
                {
                    if (SheetSetOrganizerUtilities.IsAlpha(prefixChar.ToString()))
                    {
                        alphaPrefix = alphaPrefix + prefixChar.ToString();
                    }
                    if (SheetSetOrganizerUtilities.IsNumeric(prefixChar.ToString()))
                    {
                        numericPrefix = numericPrefix + prefixChar.ToString();
                    }
                }

                //process the suffix     
                foreach (char suffixChar in suffix)
                {
                    if (SheetSetOrganizerUtilities.IsNumeric(suffixChar.ToString()))
                    {
                        numericPostfix = numericPostfix + suffixChar.ToString();
                    }
                    if (SheetSetOrganizerUtilities.IsAlpha(suffixChar.ToString()))
                    {
                        alphaPostfix = alphaPostfix + suffixChar.ToString();
                    }
                }

            // When manual sort order is on, the running counter goes into the leading field and
            // overrides all other fields for ordering, so the list's current order becomes the
            // saved order. When it is off, the field stays "0" and ordering comes only from
            // component and sheet number. The counter advances only for sheets in this list,
            // starting at 1.
            if (manualSortOrder)
            { 
                sheetOrder = sortOrder.ToString();
                sortOrder = sortOrder + 1;
            }
				
                // Builds a fixed-width, dash-separated order code whose fields sort correctly as a
                // plain string, so a string comparison of SheetOrder gives component order first,
                // then design flag, then the parts of the sheet number. Example: sheet "S-12A" in
                // Signing and Pavement Marking Plans with manual order off gives
                // "0000-02-0-000000S-0000-0012-000A". PadLeft never truncates, so a field longer
                // than its width (an alpha prefix over 7 characters, for instance) widens the code
                // and shifts every later field for that sheet.
                newSheetOrderCode = sheetOrder.PadLeft(4, '0') +
                                    "-" +
                                    componentOrder.PadLeft(2, '0') +
                                    "-" +
                                    designSheetFlag.PadLeft(1, '0') +
                                    "-" +
                                    alphaPrefix.PadLeft(7, '0') +
                                    "-" +
                                    numericPrefix.PadLeft(4, '0') +
                                    "-" +
                                    numericPostfix.PadLeft(4, '0') +
                                    "-" +
                                    alphaPostfix.PadLeft(4, '0');
                sheetData.SheetOrder = newSheetOrderCode;
            }
        }

        private void RenumberSelectedSheets()
        {
            if (SheetSetOrganizerUtilities.MultipleSheetsSelected(dataGridViewSheets))
            {
                //Validate selected Sheets are
                //1) In the Same Subset/Component
                //2) In the Same Sheetset/dst file

                ECSO_SheetData sheetData = (ECSO_SheetData)dataGridViewSheets.SelectedRows[0].DataBoundItem;

                string prevSubsetName = sheetData.ComponentName;
                string prevSheetsetFilePath = sheetData.DstFilePath;

                // Each row is compared with the one before it, so the chain of equal comparisons
                // proves that every selected row shares one component and one .dst file. The first
                // comparison is row 0 against itself.
                foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
                {
                    ECSO_SheetData selectedSheetData = (ECSO_SheetData)row.DataBoundItem;
                    string subsetName = selectedSheetData.ComponentName;
                    string sheetsetName = selectedSheetData.DstFilePath;

                    if (subsetName != prevSubsetName)
                    {
                        MessageBox.Show("Sheets selected for Re-Numbering Must be contained\nwithin the same SheetSet(.dst) file and Subset(Component).",
                              "Re-Number Sheets", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                    if (sheetsetName != prevSheetsetFilePath)
                    {
                        MessageBox.Show("Sheets selected for Re-Numbering Must be contained\nwithin the same SheetSet(.dst) file and Subset(Component).",
                            "Re-Number Sheets", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                    //Save off values for next time throug the Loop Prev = current allows it to work with only 2 entries.
                    prevSubsetName = subsetName;
                    prevSheetsetFilePath = sheetsetName;
                }

                ReNumberSheetsForm reNumberSheetsForm = new ReNumberSheetsForm();                
                DialogResult result = reNumberSheetsForm.ShowDialog();

                if (result == DialogResult.OK)
                {
                    // The order codes are recalculated over the whole master list, not just the
                    // renumbered sheets, so with manual sort order on every sheet gets a new
                    // position number.
                    ReCalculateSheetOrderCodes(masterSheetDataList); 
                    // List.Sort() with no comparer depends on ECSO_SheetData's own comparison.
                    masterSheetDataList.Sort();
                    PopulateSheetsDataGridView();
                    btnSaveChanges.Enabled = true;
                    saveChangesToolStripMenuItem.Enabled = true;

                }
            }
        }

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

        public void UpdateComponentsTreeViewImages()
        {
            if (treeViewComponents.TopNode != null)
            {
                List<string> checkedSheetSetList = new List<string>();
                List<string> selectedComponentNameList;

                //Reset Components to be Un-Filtered.
                foreach (TreeNode componentNode in treeViewComponents.TopNode.Nodes)
                {
                    componentNode.ImageIndex = 0;
                }

                //Generate List of Checked SubsetFiles
                foreach (ListViewItem item in listViewDSTFiles.Items)
                {
                    if (item.Checked)
                    {
                        // IndexOfKey returns -1 when no subitem has that name, and the indexer
                        // would then throw.
                        int index = item.SubItems.IndexOfKey("DirectoryPath");
                        checkedSheetSetList.Add(item.SubItems[index].Text);
                    }
                }
                selectedComponentNameList = new List<string>();

                //Generate List of Components to be checked
                if (checkedSheetSetList.Count > 0)
                {
                    foreach (ECSO_SheetData sheetData in masterSheetDataList)
                    {
                        // Only components that have sheets in a checked .dst get image 1. When no
                        // .dst is checked, all components stay at image 0 and the selection is
                        // left alone.
                        if (checkedSheetSetList.Contains(sheetData.DstFilePath))
                        {
                            if (!selectedComponentNameList.Contains(sheetData.ComponentName))
                            {
                                //New Component to be added to List
                                selectedComponentNameList.Add(sheetData.ComponentName);
                            }
                        }
                    }
                    foreach (TreeNode componentNode in treeViewComponents.TopNode.Nodes)
                    {
                        if (selectedComponentNameList.Contains(componentNode.Text))
                        {
                            componentNode.ImageIndex = 1;
                        }
                    }

                    treeViewComponents.SelectedNode = treeViewComponents.TopNode;
                    treeViewComponents.TopNode.Expand();
                }
            }
        }

    public void UpdatePlotFileChanges(DialogResult result)
    {
      if (result == DialogResult.OK)
      {
        //calculate new sort order before making changes
        //
        ReCalculateSheetOrderCodes(masterSheetDataList);

        //iterate thru selected rows
        //
        foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
        {
          ECSO_SheetData sheetData = (ECSO_SheetData)row.DataBoundItem;
          UpdatePlottedFileInfo(sheetData);
        }

        //update recently changed rows
        PopulateSheetsDataGridView();

        //enable save button
        //
        btnSaveChanges.Enabled = true;
        saveChangesToolStripMenuItem.Enabled = true;
      }
    }

    public void UpdatePlottedFileInfo(ECSO_SheetData sheetData)
    {
      // A foreign sheet's file is its own: it has no drawing to name a plot file after.
      if (sheetData.IsForeignSheet) return;

      //refresh component ref id
      //
      UpdateComponentReferenceId(sheetData);

      //get plot file naming components,
      //
      var plotFileName = sheetData.DwgFilePath.Substring(sheetData.DwgFilePath.LastIndexOf(@"\") + 1);
      // The folder and extension are stripped. For example, "C:\p\Plan01.dwg" becomes "Plan01".
      plotFileName = plotFileName.Remove(plotFileName.LastIndexOf("."));

      // For example, a reference id of "3", sheet "C-1" and drawing "Plan01" give "03_C-1_Plan01".
      var newPlotFileName = sheetData.ComponentRefId.PadLeft(2, '0') + "_" + sheetData.SheetNumber + "_" + plotFileName;
    }

        private void ValidateAndPlot(List<ECSO_SheetData> plotSheetDataList)
        {
            
            ProjectValidator pv = new ProjectValidator();
            List<SheetSetOrganizerCore.ValidationErrorReportData> validationErrors = pv.ValidateBeforePlotting(plotSheetDataList);

            if (validationErrors.Count == 0)
            { 
                ECSO_PlotData plotData = ConvertToPlotData(plotSheetDataList);
                if (plotData.PlotSheetSetFileDataList.Count > 0)
                {
                    PlotSheets(plotData);
                }
            }
            else
            {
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

    private void cutSheetsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      if (SheetSetOrganizerUtilities.SheetsSelected(dataGridViewSheets))
      {
        // Cutting again replaces any earlier cut that was never inserted.
        cutSheetsDataList.Clear();
        foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
        {
          cutSheetsDataList.Add((ECSO_SheetData)row.DataBoundItem);
        }

        // remove layout changes from Current Component Sheets Data - this will copy/not delete from original data GridView
        //
        var updatedPreCutDataSource = new List<ECSO_SheetData>();
        // Cut sheets are removed only from the grid's bound list, so they are hidden from the grid
        // but masterSheetDataList still holds them.
        foreach (var sheet in (List<ECSO_SheetData>)dataGridViewSheets.DataSource)
        {
          if (!cutSheetsDataList.Contains(sheet))
          {
            updatedPreCutDataSource.Add(sheet);
          }
        }
        dataGridViewSheets.DataSource = updatedPreCutDataSource;

        dataGridViewSheets.ClearSelection();
        dataGridViewSheets.Refresh();

        //update form...
        lblSheetDisplayedTotal.Text = "Sheets Displayed: " + dataGridViewSheets.Rows.Count.ToString();
        lblSheetsSelectedTotal.Text = "Sheets Selected: " + dataGridViewSheets.SelectedRows.Count.ToString();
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

    private void dataGridViewSheets_CellEndEdit(object sender, DataGridViewCellEventArgs e)
    {
      // Any error text set on the row is cleared once its edit ends.
      dataGridViewSheets.Rows[e.RowIndex].ErrorText = String.Empty;
    }

    private void dataGridViewSheets_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
    {
    }

    private void dataGridViewSheets_CellValueChanged(object sender, DataGridViewCellEventArgs e)
    {
      // A row or column index of -1 means a header cell, which has no bound sheet, so those events
      // are skipped.
      if ((e.ColumnIndex >= 0) && (e.RowIndex >= 0))
      {
        var eventSendingDataGridView = (DataGridView)sender;
        var sheetData = (ECSO_SheetData)eventSendingDataGridView.Rows[e.RowIndex].DataBoundItem;
        var columnName = eventSendingDataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].OwningColumn.Name;

        if (columnName == "SheetNumber")
        {
          // SheetName is rebuilt as number, space, title. For example, "C-3" and "Plan" give "C-3
          // Plan".
          sheetData.SheetName = sheetData.SheetNumber + " " + sheetData.SheetTitle;
          // Changing a sheet number can change the order, so order codes are recomputed and both
          // lists are re-sorted.
          ReCalculateSheetOrderCodes(masterSheetDataList);

          //update reference plot file name
          //
          UpdatePlottedFileInfo(sheetData);

          masterSheetDataList.Sort();
          var dataSource = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
          dataSource.Sort();

        }
        else if (columnName == "SheetTitle")
        {
          sheetData.SheetName = sheetData.SheetNumber + " " + sheetData.SheetTitle;
        }
        else if (columnName == "ComponentName")
        {
          // Changing the component can move the sheet to another group, so order codes, the plot
          // name and the tree images are all refreshed.
          ReCalculateSheetOrderCodes(masterSheetDataList);

          //update reference plot file name
          //
          UpdatePlottedFileInfo(sheetData);

          masterSheetDataList.Sort();
          var dataSource = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
          dataSource.Sort();

          //update component images
          //
          UpdateComponentsTreeViewImages();
        }

        eventSendingDataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].Style.ForeColor = System.Drawing.Color.Green;
        // NeedsSaving is what ContainsUnsavedChanges checks before closing or plotting.
        sheetData.NeedsSaving = true;
        dataGridViewSheets.ClearSelection();
        dataGridViewSheets.Refresh();
        btnSaveChanges.Enabled = true;
        saveChangesToolStripMenuItem.Enabled = true;
      }
    }

    private void dataGridViewSheets_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
    {
      if (dataGridViewSheets.Rows.Count > 0)
      {
        var columnSelected = dataGridViewSheets.Columns[e.ColumnIndex].Name;
        var sourceList = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
        // Column sorting reorders only the grid's bound list, not masterSheetDataList.
        SortSheetsByColumnName(columnSelected, sourceList);
        dataGridViewSheets.Refresh();
      }
    }

    private void dataGridViewSheets_CurrentCellDirtyStateChanged(object sender, EventArgs e)
    {
      var dgv = (DataGridView)sender;
    }

    private void dataGridViewSheets_DataError(object sender, DataGridViewDataErrorEventArgs e)
    {

      var dataGridView = (DataGridView)sender;

      var ecsoRow = dataGridView.Rows[e.RowIndex];
      var dataGridViewCell = dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex];

      var dataGridViewColumn = dataGridViewCell.OwningColumn;
      var columnName = dataGridViewColumn.Name;

      // When a cell value cannot be shown, the county columns get a single space and ComponentName
      // gets "Unknown". Other columns are left as they are.
      if (columnName == "County1" || columnName == "County2" || columnName == "County3")
      {
        dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = " ";
      }
      else if (columnName == "ComponentName")
      {
        dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = "Unknown";
      }
    }

    private void dataGridViewSheets_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
    {
      //remove an existing event-handler first
      //
      dataGridViewSheets.EditingControl.KeyPress
          -= new KeyPressEventHandler
                  (editingControl_KeyPress);

      dataGridViewSheets.EditingControl.KeyPress
          += new KeyPressEventHandler
                  (editingControl_KeyPress);
    }

    private void dataGridViewSheets_SelectionChanged(object sender, EventArgs e)
    {
      lblSheetsSelectedTotal.Text = "Sheets Selected: " + dataGridViewSheets.SelectedRows.Count.ToString();
    }

    private void editingControl_KeyPress(object sender, KeyPressEventArgs e)
    {
      // This handler runs for every editable column, but it filters keys only in SheetTitle.
      var colName = dataGridViewSheets.CurrentCell.OwningColumn.Name;
      if (colName == "SheetTitle")
      {
        // These characters are rejected as they are typed into the sheet title. Since a title
        // becomes part of SheetName, this also blocks characters reserved in Windows file names.
        // Enter, Tab, Esc and Backspace are not in the list, so they still work.
        if (e.KeyChar == '\\' || e.KeyChar == ','
              || e.KeyChar == '<' || e.KeyChar == '>'
              || e.KeyChar == '/' || e.KeyChar == '?'
              || e.KeyChar == '"' || e.KeyChar == '\''
              || e.KeyChar == ':' || e.KeyChar == ';'
              || e.KeyChar == '*' || e.KeyChar == '=' || e.KeyChar == '|')
        {
          //cancel character presses - they are not valid characters
          //allow for ENTER, Tab, esc, and backspace however...
          MessageBox.Show(@" Invalid character ' " + e.KeyChar.ToString() + @" ' for this field.",
              @"SheetSetOrganizer Character Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
          e.Handled = true;
        }
      }
    }

    private void insertCutSheetsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      //insert cut sheets step 2 - insert sheets into list then update datagridview
      //
      if (cutSheetsDataList.Count > 0)
      {
        // The cut list is sorted first so the block is inserted in the sheets' own sort order, not
        // in the order the rows were selected.
        cutSheetsDataList.Sort();

        // Insertion goes ahead when the grid is empty, with the cut sheets becoming the whole
        // list, or when at least one row is selected. Otherwise nothing is inserted and the cut
        // list is kept.
        if (dataGridViewSheets.Rows.Count <= 0 || SheetSetOrganizerUtilities.SheetsSelected(dataGridViewSheets))
        {
          var postCutSheetsList = new List<ECSO_SheetData>();

          if (dataGridViewSheets.SelectedRows.Count > 0)
          {
            var preCutSheetsList = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
            foreach (var sheet in preCutSheetsList)
            {
              // Cut sheets are inserted as one block directly in front of the first selected row,
              // so the selected sheet ends up just after them.
              if (sheet.Equals((ECSO_SheetData)dataGridViewSheets.SelectedRows[0].DataBoundItem))
              {
                foreach (var cutSheet in cutSheetsDataList)
                {
                  postCutSheetsList.Add(cutSheet);
                }
              }
              postCutSheetsList.Add(sheet);
            }
          }
          else
          {
            foreach (var sheet in cutSheetsDataList)
            {
              postCutSheetsList.Add(sheet);
            }
          }

          // update collections and datagridview
          // set manual sort order flag to prevent re-sorting later...
          manualSortOrder = true;
          // Order codes are recomputed from the rearranged list before it is sorted. The
          // manualSortOrder flag set above marks the order as user-defined.
          ReCalculateSheetOrderCodes(postCutSheetsList);
          postCutSheetsList.Sort();
          // The grid is bound to this new list, while masterSheetDataList is not rearranged here.
          dataGridViewSheets.DataSource = postCutSheetsList;
          cutSheetsDataList.Clear();

          dataGridViewSheets.ClearSelection();
          dataGridViewSheets.Refresh();

          //update form...
          lblSheetDisplayedTotal.Text = "Sheets Displayed: " + dataGridViewSheets.Rows.Count.ToString();
          lblSheetsSelectedTotal.Text = "Sheets Selected: " + dataGridViewSheets.SelectedRows.Count.ToString();
        }
        else
        {
          return;
        }
      }
    }

    private void moveDownToolStripMenuItem_Click(object sender, EventArgs e)
    {

      if (SheetSetOrganizerUtilities.SingleSheetSelected(dataGridViewSheets))
      {
        var row = dataGridViewSheets.SelectedRows[0];
        var sheetData = (ECSO_SheetData)row.DataBoundItem;

        int masterSheetDataListIndex = -1;
        int currentItemIndex = -1;
        foreach (var sheetData1 in masterSheetDataList)
        {
          masterSheetDataListIndex++;
          if (sheetData1.Equals(sheetData))
          {
            currentItemIndex = masterSheetDataListIndex;
            break;
          }
        }
        // This test fails for -1 (not found) and for the last index, which has no next sheet to
        // swap with.
        if (currentItemIndex >= 0 && currentItemIndex < masterSheetDataList.Count - 1)
        {
          var nextSheetData = masterSheetDataList.ElementAt(currentItemIndex + 1);
          if (sheetData.ComponentName != nextSheetData.ComponentName)
          {
            //indicate cannot move Sheets outside of their current Component
            //
            var answer = MessageBox.Show("Warning: Next Sheet's Component does Not match selected Sheet's Component!"
                          + "\n\nSheets can Not be moved outside of thier current Component.\n\n" +
                          "If this is your desired intent, please change the Sheet's Component first and try again.",
                          "Re-Order Sheets (Move Down)", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return;
          }
          // Removing the sheet and reinserting it one slot later swaps it with the next sheet. For
          // example, index 2 moves to index 3.
          masterSheetDataList.RemoveAt(currentItemIndex);
          masterSheetDataList.Insert(currentItemIndex + 1, sheetData);
          manualSortOrder = true;
          ReCalculateSheetOrderCodes(masterSheetDataList);
          masterSheetDataList.Sort();

          var dataSource = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
          dataSource.Sort();

          //deselct rows
          //
          dataGridViewSheets.ClearSelection();
          dataGridViewSheets.Refresh();

          //set focus on selected sheet
          //
          var selectedRowIndex = dataSource.IndexOf(sheetData);
          dataGridViewSheets.Rows[selectedRowIndex].Selected = true;
        }
      }
    }

        private bool DataGridViewColumnSelector(bool createSelector)
        {
            // A selector is built only when true is passed. It is not kept or shown here, and the
            // argument is returned unchanged.
            if (createSelector == true)
            {
                DataGridViewColumnSelector dgvColumnSelector = new DataGridViewColumnSelector(dataGridViewSheets);
                dgvColumnSelector.MaxHeight = 100;
                dgvColumnSelector.Width = 200;
            }

            return createSelector;
        }
    }
}
