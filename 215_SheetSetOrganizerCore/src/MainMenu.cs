/*
 * Gathers, orders, filters, plots and merges the sheets of a loaded project for the main form,
 * working on form state shared across its methods: masterProjectData, masterSheetDataList,
 * projectRoot, manualSortOrder and the sheets grid, sheet-set list view and components tree view.
 * Sheet sets are walked recursively through nested subsets, both to flatten their sheets into one
 * list and to reset each changed sheet's baseline values. ReCalculateSheetOrderCodes writes
 * SheetOrder and ComponentRefId, which the sorting methods then rely on. For output,
 * ValidateAndPlot groups sheets by sheet-set file and drawing before handing them to
 * SheetSetPublisher. CreateProjectPDFFile later merges the per-layout PDFs, rebuilding their paths
 * with the same formula used when plotting. PopulateSheetsDataGridView rebuilds the grid from the
 * checked sheet-set files and the component nodes tagged SELECTED.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using PELTELIN.CADD.Civil3D.Core;

using ComponentsXMLData = PELTELIN.CADD.Common.ComponentsXMLData;

namespace SheetSetOrganizerCore
{
    public partial class MainMenu : Form
    {

        /// <summary>
        /// Flattens every sheet of every sheet set into a single new list. Each set contributes its
        /// own sheets first, then its subsets' sheets. With no project root loaded (projectRoot is
        /// ""), the list comes back empty and masterProjectData is never read.
        /// </summary>
        private List<ECSO_SheetData> GetProjectSheetData()
        {
   
            List<ECSO_SheetData> projectSheets = new List<ECSO_SheetData>();

            if (projectRoot != "")
            {
                foreach (ECSO_SheetSetData sheetSetData in masterProjectData.SheetSetDataList)
                {
                    projectSheets.AddRange(sheetSetData.SheetDataList);
                    GetSubsetSheetData(projectSheets, sheetSetData.SubSetDataList);
                }
            }

            return projectSheets;
        }
        /// <summary>
        /// Appends sheets depth first, adding a subset's child subsets before the subset's own
        /// sheets. Example: subset S1 holding child S1a yields S1a's sheets and then S1's. The
        /// caller's list is filled in place, and nothing is returned.
        /// </summary>
        private void GetSubsetSheetData(List<ECSO_SheetData> projectSheets, List<ECSO_SubSetData> subSetDataList)
        {
            foreach (ECSO_SubSetData subSetData in subSetDataList)
            {
                if (subSetData.SubSetDataList.Count > 0)
                {
                    GetSubsetSheetData(projectSheets, subSetData.SubSetDataList);
                }
                projectSheets.AddRange(subSetData.SheetDataList);
            }
        }
        /// <summary>
        /// Resets baselines for one sheet set: all nested subsets first, then the set's own
        /// top-level sheets.
        /// </summary>
        private void ProcessSheetSetData(ECSO_SheetSetData sheetSetData)
        {
            ProcessSubSetData(sheetSetData.SubSetDataList);
            UpdateSheetCompositeKeys(sheetSetData.SheetDataList);
        }
        /// <summary>
        /// Walks the subsets in the same child-before-parent order as GetSubsetSheetData and resets
        /// every sheet list it meets.
        /// </summary>
        private void ProcessSubSetData(List<ECSO_SubSetData> subSetDataList)
        {
            foreach (ECSO_SubSetData subSetData in subSetDataList)
            {
                if (subSetData.SubSetDataList.Count > 0)
                {
                    ProcessSubSetData(subSetData.SubSetDataList);
                }
                UpdateSheetCompositeKeys(subSetData.SheetDataList);
            }
        }
        /// <summary>
        /// Applies the baseline reset to every sheet set in the loaded project. After this call, no
        /// sheet in the tree is left flagged NeedsSaving.
        /// </summary>
        private void UpdateProjectCompositeKeys()
        {
            foreach (ECSO_SheetSetData sheetSetData in masterProjectData.SheetSetDataList)
            {
                ProcessSheetSetData(sheetSetData);
            }
        }
        /// <summary>
        /// Turns each sheet's current values into its new "original" values. Only sheets flagged
        /// NeedsSaving change, and their flag is cleared afterwards, so a second call leaves them
        /// untouched. Later comparisons against the Original* fields then start from this point.
        /// </summary>
        private void UpdateSheetCompositeKeys(List<ECSO_SheetData> sheetDataList)
        {
            foreach (ECSO_SheetData sheetData in sheetDataList)
            {
                if (sheetData.NeedsSaving == true)
                {
                    sheetData.OriginalSheetNumber = sheetData.SheetNumber;
                    sheetData.OriginalSheetName = sheetData.SheetName;
                    sheetData.OriginalSheetTitle = sheetData.SheetTitle;
                    sheetData.OriginalComponentName = sheetData.ComponentName;
                    sheetData.NeedsSaving = false;
                }
            }
        }
        /// <summary>
        /// Sorts the list in place by the named column using each property's string CompareTo. Both
        /// "SheetNumber" and any unrecognised column name sort by the SheetOrder code instead.
        /// List.Sort is not stable, so rows with equal keys may change their relative order.
        /// </summary>
        private void SortSheetsByColumnName(string columnName, List<ECSO_SheetData> dataSource)

        {
            if (columnName == "SheetNumber")
            {
                // SheetOrder's zero-padded fields make plain string order match numeric order. For
                // example, "0002" sorts before "0010", while unpadded "2" would sort after "10".
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.SheetOrder.CompareTo(sd2.SheetOrder);
                });
            }
            else if (columnName == "SheetName")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.SheetName.CompareTo(sd2.SheetName);
                });
            }
            else if (columnName == "SheetTitle")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.SheetTitle.CompareTo(sd2.SheetTitle);
                });
            }
            else if (columnName == "SheetDescription")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.SheetDescription.CompareTo(sd2.SheetDescription);
                });
            }
            else if (columnName == "ComponentName")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.ComponentName.CompareTo(sd2.ComponentName);
                });
            }
            else if (columnName == "FPID1")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.FPID1.CompareTo(sd2.FPID1);
                });
            }
            else if (columnName == "FPID2")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.FPID2.CompareTo(sd2.FPID2);
                });
            }
            else if (columnName == "FPID3")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.FPID3.CompareTo(sd2.FPID3);
                });
            }
            else if (columnName == "County1")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.County1.CompareTo(sd2.County1);
                });
            }
            else if (columnName == "County2")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.County2.CompareTo(sd2.County2);
                });
            }
            else if (columnName == "County3")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.County3.CompareTo(sd2.County3);
                });
            }
            else if (columnName == "RoadNumber")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.RoadNumber.CompareTo(sd2.RoadNumber);
                });
            }
            else if (columnName == "ProjectDescription")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.ProjectDescription.CompareTo(sd2.ProjectDescription);
                });
            }
            else if (columnName == "StructProjectName")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.StructProjectName.CompareTo(sd2.StructProjectName);
                });
            }
            else if (columnName == "DwgFilePath")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.DwgFilePath.CompareTo(sd2.DwgFilePath);
                });
            }
            else if (columnName == "DstFilePath")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.DstFilePath.CompareTo(sd2.DstFilePath);
                });
            }
            else if (columnName == "DesignedBy")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.DesignedBy.CompareTo(sd2.DesignedBy);
                });
            }
            else if (columnName == "DesignCheckedBy")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.DesignCheckedBy.CompareTo(sd2.DesignCheckedBy);
                });
            }
            else if (columnName == "DrawnBy")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.DrawnBy.CompareTo(sd2.DrawnBy);
                });
            }
            else if (columnName == "DrawingCheckedBy")
            {
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.DrawingCheckedBy.CompareTo(sd2.DrawingCheckedBy);
                });
            }
            else
            {
                // The fallback for unrecognised names gives the same order as "SheetNumber".
                dataSource.Sort(delegate (ECSO_SheetData sd1, ECSO_SheetData sd2)
                {
                    return sd1.SheetOrder.CompareTo(sd2.SheetOrder);
                });
            }

        }

        public void Rev_UpdatePlottedFileInfo(ECSO_SheetData sheetData, string RevisionNum) 
        {
            //Determine the Dgn Base File Name from the File Path
            string sheetNumber = sheetData.SheetNumber;
            string componentID = sheetData.ComponentRefId;
            string filepath = sheetData.DwgFilePath;

            // Takes the file name after the last backslash and cuts off its extension. For
            // example, "C:\p\Plan.dwg" gives "Plan", and a path with no backslash is used whole.
            string dgnFileNameOnly = filepath.Substring(filepath.LastIndexOf("\\") + 1);
                dgnFileNameOnly = dgnFileNameOnly.Remove(dgnFileNameOnly.LastIndexOf("."));

            //create pdf name and set location
            string fileName = componentID.PadLeft(2, '0') + "_"+ sheetNumber +"_" + dgnFileNameOnly + "_r" + RevisionNum;
        
        }
        #region Plot Tab
        /// <summary>
        /// Renumbering is allowed only when every selected row shares one component name and one
        /// .dst file path. The first selected row is the starting reference, and each row is then
        /// checked against the row before it, which amounts to all rows matching. On the first
        /// mismatch, the warning is shown and nothing changes.
        /// </summary>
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

                // The first pass compares the reference row with itself, so even a two-row
                // selection is compared once across the pair.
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

                // After the dialog confirms, order codes are rebuilt for the whole master list,
                // not just the selection. The list is then re-sorted and the grid rebuilt, and
                // both save controls are enabled so the changes can be written.
                if (result == DialogResult.OK)
                {
                    ReCalculateSheetOrderCodes(masterSheetDataList); 
                    masterSheetDataList.Sort();
                    PopulateSheetsDataGridView();
                    btnSaveChanges.Enabled = true;
                    saveChangesToolStripMenuItem.Enabled = true;

                }
            }
        }
        /// <summary>
        /// Plots the entire master list, or shows an information message when it is empty.
        /// </summary>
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
        /// <summary>
        /// Plotting happens only when the validator reports no errors and at least one sheet-set
        /// group was produced. An empty input list yields no groups, so nothing is plotted.
        /// </summary>
        private void ValidateAndPlot(List<ECSO_SheetData> plotSheetDataList)
        {
            
            ProjectValidator pv = new ProjectValidator();
            List<ValidationErrorReportData> validationErrors = pv.ValidateBeforePlotting(plotSheetDataList);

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
        /// Builds a three-level tree of sheet set, drawing and layout from a flat list. A new group
        /// starts only when the path changes from one sheet to the next, so grouping depends on
        /// sheets with the same paths being next to each other. Example: A.dst/x.dwg L1,
        /// A.dst/x.dwg L2, A.dst/y.dwg L3, B.dst/y.dwg L4 gives A with x:[L1,L2] and y:[L3], then B
        /// with y:[L4].
        /// </summary>
        private ECSO_PlotData ConvertToPlotData(List<ECSO_SheetData> sheetsDataList)
        {
            ECSO_PlotData plotData = new ECSO_PlotData(PlotDeviceName,MediaName);
            ECSO_PlotSheetSetFileData plotSheetSetData = null;
            ECSO_PlotDrawingFileData plotDrawingFileData = null; 
            string prevSheetSetFilePath = "";
            string prevDwgFilePath = "";

            foreach (ECSO_SheetData sheetData in sheetsDataList)
            {
                if (prevSheetSetFilePath == "" ||
                    sheetData.DstFilePath != prevSheetSetFilePath)
                {
                    // Before starting a new sheet-set group, the open drawing group is closed into
                    // the old set and the old set into the result. Setting the drawing to null is
                    // what forces a fresh drawing group below.
                    if (plotDrawingFileData != null)
                    {
                        plotSheetSetData.PlotDrawingFileDataList.Add(plotDrawingFileData);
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

                // The output PDF sits in the project root and is named "<drawing
                // name>-<layout>.pdf". For example, x.dwg with layout "L1" gives "x-L1.pdf".
                // CreateProjectPDFFile rebuilds this same path, so the two formulas must stay
                // identical.
                FileInfo dwgFileInfo = new FileInfo(sheetData.DwgFilePath);
                // Replace removes every occurrence of the extension text, not only the trailing
                // one.
                string dwgFileNameWithoutExtension = dwgFileInfo.Name.Replace(dwgFileInfo.Extension, "");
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

        /// <summary>
        /// Sends the grouped sheets to the publisher, then rebuilds the grid. Any exception thrown
        /// while plotting or collecting results is reported in a message box rather than passed on
        /// to the caller.
        /// </summary>
        private void PlotSheets(ECSO_PlotData plotData)
        {
            List<PlottedSheetsErrorReportData> plottedSheetsErrorReportDataList = new List<PlottedSheetsErrorReportData>();

            try
            {
                // Each returned error entry is copied field by field into a report record.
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
        /// <summary>
        /// Delegates the plotting to SheetSetPublisher, passing the saved PromptUser setting, and
        /// returns its error data.
        /// </summary>
        private ECSO_PlotErrorData PlotFiles(ECSO_PlotData plotData)
        {
            ECSO_PlotErrorData plotErrorData = new ECSO_PlotErrorData();

            plotErrorData = SheetSetPublisher.PlotFiles(plotData, Settings.Default.PromptUser);

            return plotErrorData;
        }
        /// <summary>
        /// Lists every plotted layout that has no matching error entry, tagged with the device,
        /// media, sheet-set and drawing paths. A layout is dropped when any error carries the same
        /// layout name, whichever drawing or sheet set that error came from.
        /// </summary>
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
        /// Merges every sheet's PDF into a single Project.pdf in the project root, in the order
        /// masterSheetDataList.Sort gives. The per-layout files are deleted afterwards. When
        /// validation reports errors, nothing is created and no message is shown here.
        /// </summary>
        private void CreateProjectPDFFile()
        {
            try
            {
                ProjectValidator pv = new ProjectValidator();
                List<ValidationErrorReportData> validationErrors = pv.ValidateBeforeFileCreation(masterSheetDataList);

                if (validationErrors.Count == 0)
                {
                    //Validation Passed
                    List<string> dwgLayoutFiles = new List<string>();
                    // Sorting first fixes the page order of the merged file.
                    masterSheetDataList.Sort();

                    foreach (ECSO_SheetData sheetData in masterSheetDataList)
                    {
                        FileInfo dwgFileInfo = new FileInfo(sheetData.DwgFilePath);
                        string dwgFileNameWithoutExtension = dwgFileInfo.Name.Replace(dwgFileInfo.Extension, "");
                        dwgLayoutFiles.Add(Path.Combine(projectRoot, dwgFileNameWithoutExtension + "-" + sheetData.SheetLayoutName + ".pdf"));
                    }

                    // If the merge throws, the catch block reports it and the per-layout files are
                    // left on disk, because the deletes below are never reached.
                    PELTELIN.CADD.Reports.Core.Utilities.PDFUtilities.CreateProjectPDF(dwgLayoutFiles, projectRoot + "\\Project.pdf");

                    //Delete seperate file associated with each ss file.
                    foreach (string fileName in dwgLayoutFiles)
                    {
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



        /// <summary>
        /// Rebuilds the tree as one project node, named after projectRoot, with one child per
        /// default component, in the order given by GetDefaultSheetComponents. Existing nodes are
        /// cleared first, and afterwards the project node is expanded and selected.
        /// </summary>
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
        /// <summary>
        /// Marks the components that hold sheets from any checked sheet-set file: every component
        /// node is reset to image 0, then matching ones get image 1. When nothing is checked, all
        /// nodes stay at image 0 and the selection is left alone. Nothing happens until the tree
        /// has a top node.
        /// </summary>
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
                        // The "DirectoryPath" sub-item holds the text compared against each
                        // sheet's DstFilePath below.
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
                        if (checkedSheetSetList.Contains(sheetData.DstFilePath))
                        {
                            // The Contains check keeps each component name in the list only once.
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
        /// <summary>
        /// Rebuilds the grid's data source from the master list. It keeps only sheets whose .dst
        /// path is checked in the list view, and narrows them further to components whose tree node
        /// is tagged "SELECTED" when any such tag exists. With no checked sheet-set files, the grid
        /// comes back empty.
        /// </summary>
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
                    // Only the children of top-level nodes are checked for the SELECTED tag, so
                    // the project node itself is never collected here.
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
                    // When no component is tagged, or the tagged names include projectRoot, every
                    // sheet from the checked files is shown.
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
				
            // A new list is bound on every call, so the grid never keeps rows from an earlier
            // filter.
            dataGridViewSheets.DataSource = dataSource;

            // Row formatting needs the rows that exist only after binding, and the selection is
            // cleared afterwards. The totals below are read after both steps, so they show the
            // final state.
            FormatObsoleteSheetRows();
            dataGridViewSheets.ClearSelection();
            dataGridViewSheets.Refresh();
            dataGridViewSheets.Focus();

            //update Total Display Controls
            lblSheetDisplayedTotal.Text = "Sheets Displayed: " + dataGridViewSheets.Rows.Count.ToString();
            lblSheetsSelectedTotal.Text = "Sheets Selected: " + dataGridViewSheets.SelectedRows.Count.ToString();

            EnableSheetDisplayControls();

        }
        /// <summary>
        /// Builds a sortable SheetOrder code for each sheet and also sets ComponentRefId. The code
        /// has seven dash-separated, zero-padded fields: manual order (4), component order (2),
        /// design flag (1), alpha prefix (7), numeric prefix (4), numeric suffix (4) and alpha
        /// suffix (4).
        /// </summary>
        public void ReCalculateSheetOrderCodes(List<ECSO_SheetData> sheetDataList)
        {
        // Runs across calls to the loop body, so with manualSortOrder set the sheets get 1, 2, 3
        // in list order. Otherwise every sheet keeps "0".
        int sortOrder = 1;
            foreach (ECSO_SheetData sheetData in sheetDataList)
            {
                string sheetOrder = "0";
                string componentOrder = "";
                string designSheetFlag = "1";
                string alphaPrefix = "";
                string numericPrefix = "";
                string alphaPostfix = "";
                string numericPostfix = "";
                string newSheetOrderCode = "";
				string sheetNumberResult = "";

                // A null sheet number is treated as an empty string, so the prefix and suffix
                // fields all end up zero-padded.
                if (sheetData.SheetNumber != null)
                {
                sheetNumberResult = sheetData.SheetNumber;
                }
				
                // Component names map to fixed two-digit orders, with "99" for "Unknown" and any
                // unlisted name. In several components, a sheet number starting with that
                // component's letters sets the flag to "0", which places it before flagged "1"
                // sheets of the same component in code order.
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
                    default:
                        componentOrder = "99";
                        break;
                }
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

            if (manualSortOrder)
            { 
                sheetOrder = sortOrder.ToString();
                sortOrder = sortOrder + 1;
            }
				
                // PadLeft only pads and never truncates, so a part longer than its width keeps its
                // full length and shifts the fields after it. For example, manual order 1 becomes
                // "0001", and component "06" stays "06".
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
        /// <summary>
        /// Refills the "edit selected cells" drop-down with the header text of each visible column
        /// outside the excluded set. The excluded columns are the identity, original-value, path,
        /// date and layout columns. If any selected row is read-only, every entry is disabled.
        /// </summary>
        public void PopulateEditCellsDropDown()
        {
            //Clear Edit Selected Cells Drop List
            editSelectedCellsToolStripMenuItem.DropDownItems.Clear();

            foreach (DataGridViewColumn dataGridViewColumn in SheetSetOrganizerCore.mainForm.dataGridViewSheets.Columns)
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
            // One read-only row is enough, so the loop stops at the first one found.
            foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
            {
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

        #endregion

        /// <summary>
        /// Returns its argument unchanged. When it is true, a column selector is constructed for
        /// the sheets grid with a maximum height of 100 and a width of 200.
        /// </summary>
        private bool DataGridViewColumnSelector(bool createSelector)
        {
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
