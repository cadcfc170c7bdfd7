using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PELTELIN.CADD.Common;

namespace SheetSetOrganizer
{
    // The members of MainMenu its menus and forms call and no file holds: the project's files (sheet index, project
    // index, their revision forms), viewing them, plotting the sheets whose plot files are missing or out of date,
    // the signed-sheet check of the grid's selection and the foreign sheets of the organizer's manifest as sheets.
    // The file names are those the project checker (179) looks for: sheetndx.htm, deltandx<revision>.htm and
    // ProjectIndex.xml at the project root.
    public partial class MainMenu
    {
        private const string SheetIndexFileName = "sheetndx.htm";
        private const string ProjectIndexFileName = "ProjectIndex.xml";
        private const string ProjectPDFFileName = "Project.pdf";

        private string RevisionSheetIndexFileName => "deltandx" + masterProjectData.HighestRevisionNumber + ".htm";
        private string RevisionPDFFileName => "Revision " + masterProjectData.HighestRevisionNumber + ".pdf";
        private string RevisionProjectPDFFileName => "Project Revision " + masterProjectData.HighestRevisionNumber + ".pdf";

        /// <summary>True when a selected grid row is a signed sheet.</summary>
        public bool CheckSelectedRowsForSignedSheets()
        {
            return dataGridViewSheets.SelectedRows.Cast<DataGridViewRow>().Any(r => r.DataBoundItem is ECSO_SheetData sheetData && sheetData.Signed);
        }

        /// <summary>The sheets of the current revision (a revision entry of the project's highest number).</summary>
        private List<ECSO_SheetData> GetRevisedSheets()
        {
            string revision = masterProjectData.HighestRevisionNumber.ToString();
            return masterSheetDataList.Where(s => s.RevisionDataList.Any(r => r.RevisionNumber == revision)).ToList();
        }

        /// <summary>
        /// Runs the file-creation checks on the sheets; shows the errors' report and returns false when any is found.
        /// </summary>
        private bool ValidateBeforeFileCreation(List<ECSO_SheetData> sheetDataList)
        {
            ProjectValidator pv = new ProjectValidator();
            List<SheetSetOrganizerCore.ValidationErrorReportData> errorList = pv.ValidateBeforeFileCreation(sheetDataList);
            if (errorList.Count > 0)
            {
                ReportViewerForm reportForm = new ReportViewerForm(errorList);
                reportForm.Show();
                return false;
            }
            return true;
        }

        private void CreateSheetNdxHTMLFile()
        {
            CreateSheetIndex(masterSheetDataList, SheetIndexFileName);
        }

        private void CreateRevisionSheetNDX()
        {
            CreateSheetIndex(GetRevisedSheets(), RevisionSheetIndexFileName);
        }

        private void CreateSheetIndex(List<ECSO_SheetData> sheetDataList, string fileName)
        {
            if (!ValidateBeforeFileCreation(sheetDataList)) return;
            sheetDataList.Sort();
            if (new SheetIndexHTMLReport().CreateSheetIndexHTMLFile(sheetDataList, fileName, false))
            {
                MessageBox.Show(fileName + " Successfully Created!", "Create Sheet Index", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Writes ProjectIndex.xml at the project root: the project's components and, for each current sheet (obsolete
        /// ones left out) in sheet order, its drawing file and sheet information.
        /// </summary>
        private void CreateProjectIndexXMLFile()
        {
            if (!ValidateBeforeFileCreation(masterSheetDataList)) return;
            try
            {
                masterSheetDataList.Sort();
                ProjectIndexXMLData projectIndexXMLData = new ProjectIndexXMLData
                {
                    ProjectRootDirectoryPath = projectRoot,
                    ManualSheetOrder = manualSortOrder
                };
                int sortOrder = 1;
                foreach (ECSO_SheetData sheetData in masterSheetDataList.Where(s => !s.MarkedAsObsolete))
                {
                    FileInfo fileInfo = new FileInfo(sheetData.IsForeignSheet ? sheetData.PlotFilePath + sheetData.PlotFileExtension : sheetData.DwgFilePath);
                    projectIndexXMLData.FileSheetInfo.Add(new ProjectIndexXMLData.FileSheetInfoData
                    {
                        FilePath = Path.GetDirectoryName(fileInfo.FullName),
                        FileName = Path.GetFileNameWithoutExtension(fileInfo.Name),
                        FileExtension = fileInfo.Extension,
                        FileSize = fileInfo.Exists ? fileInfo.Length.ToString() : "0",
                        SheetInfo = new ProjectIndexXMLData.SheetInfoData
                        {
                            SheetNumber = sheetData.SheetNumber,
                            ComponentRefId = sheetData.ComponentRefId,
                            SheetDescription = sheetData.SheetTitle,
                            SortOrder = (sortOrder++).ToString(),
                            PlotFilePath = sheetData.PlotFilePath + sheetData.PlotFileExtension
                        }
                    });
                }
                using (ProjectIndexXMLUtilities projectIndexXMLUtilities = new ProjectIndexXMLUtilities())
                {
                    projectIndexXMLUtilities.SerializeProjectIndexXMLFile(projectIndexXMLData, Path.Combine(projectRoot, ProjectIndexFileName));
                }
                MessageBox.Show(ProjectIndexFileName + " Successfully Created!", "Create Project Index XML", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to Create " + ProjectIndexFileName + "!\n\nError Message: " + ex.Message, "Create Project Index XML",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void CreateRevisionPDF()
        {
            MergeSheetPDFs(GetRevisedSheets(), RevisionPDFFileName);
        }

        private void CreateRevisionProjectPDF()
        {
            MergeSheetPDFs(masterSheetDataList, RevisionProjectPDFFileName);
        }

        /// <summary>Merges the sheets' plot files, in sheet order, into one PDF at the project root.</summary>
        private void MergeSheetPDFs(List<ECSO_SheetData> sheetDataList, string fileName)
        {
            if (!ValidateBeforeFileCreation(sheetDataList)) return;
            try
            {
                sheetDataList.Sort();
                List<string> plotFiles = sheetDataList.Select(s => s.PlotFilePath + s.PlotFileExtension).ToList();
                PELTELIN.CADD.Reports.Core.Utilities.PDFUtilities.CreateProjectPDF(plotFiles, Path.Combine(projectRoot, fileName));
                MessageBox.Show(fileName + " Successfully Created!", "Create PDF", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to Create " + fileName + "!\n\nError Message: " + ex.Message, "Create PDF", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void ViewSheetIndexHTML() => ViewProjectFile(SheetIndexFileName);
        private void ViewProjectPDF() => ViewProjectFile(ProjectPDFFileName);
        private void ViewRevSheetIndexHTML() => ViewProjectFile(RevisionSheetIndexFileName);
        private void ViewRevProjectPDF() => ViewProjectFile(RevisionProjectPDFFileName);
        private void ViewRevisionPDF() => ViewProjectFile(RevisionPDFFileName);

        /// <summary>Opens the project-root file in the program its type is associated with; a missing one is reported.</summary>
        private void ViewProjectFile(string fileName)
        {
            string filePath = Path.Combine(projectRoot, fileName);
            if (!File.Exists(filePath))
            {
                MessageBox.Show(fileName + " not found!\n\nPlease create the file and try again.", "View File", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            try
            {
                Process.Start(filePath);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to open " + fileName + "!\n\nError Message: " + ex.Message, "View File", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>Plots the plottable sheets whose plot file does not exist.</summary>
        private void PlotMissingSheets()
        {
            PlotSheetsWhere(s => !File.Exists(s.PlotFilePath + s.PlotFileExtension), "No Sheets with Missing Plot Files Found!", "Plot Missing Sheets");
        }

        /// <summary>Plots the plottable sheets whose plot file is missing or older than the sheet's drawing.</summary>
        private void PlotOutOfDateSheets()
        {
            PlotSheetsWhere(s => !File.Exists(s.PlotFilePath + s.PlotFileExtension) ||
                                 File.GetLastWriteTime(s.PlotFilePath + s.PlotFileExtension) < File.GetLastWriteTime(s.DwgFilePath),
                "No Out of Date Sheets Found!", "Plot Out of Date Sheets");
        }

        private void PlotSheetsWhere(Func<ECSO_SheetData, bool> select, string noneMessage, string title)
        {
            List<ECSO_SheetData> plotSheetDataList = masterSheetDataList.Where(s => !s.IsForeignSheet && s.AllowPlotting && select(s)).ToList();
            if (plotSheetDataList.Count > 0)
            {
                ValidateAndPlot(plotSheetDataList);
            }
            else
            {
                MessageBox.Show(noneMessage, title, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>Plots the plottable sheets of the sheet sets (and their subsets) chosen in the sheet-set selection.</summary>
        internal void PlotSheetSets(List<ECSO_SheetSetData> sheetSetDataList)
        {
            List<ECSO_SheetData> sheets = new List<ECSO_SheetData>();
            foreach (ECSO_SheetSetData sheetSetData in sheetSetDataList)
            {
                sheets.AddRange(sheetSetData.SheetDataList);
                GetSubsetSheetData(sheets, sheetSetData.SubSetDataList);
            }
            List<ECSO_SheetData> plotSheetDataList = sheets.Where(s => s.AllowPlotting).ToList();
            if (plotSheetDataList.Count > 0)
            {
                ValidateAndPlot(plotSheetDataList);
            }
            else
            {
                MessageBox.Show("No Sheets Found to Plot!", "Plot Sheets by Sheet Set", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Adds the foreign sheets to the organizer's manifest (none: keeps its list as edited), writes the manifest
        /// (_meta_info\SheetSetOrganizer.xml) and shows the project's sheets again.
        /// </summary>
        internal void SaveForeignSheets(List<SSOManifestXMLData.ForeignSheetXMLData> addedForeignSheets)
        {
            if (addedForeignSheets != null)
            {
                ssoManifestXMLData.ForeignSheets.ForeignSheetsList.AddRange(addedForeignSheets);
            }
            string metaInfoDirectory = Path.Combine(projectRoot, "_meta_info");
            Directory.CreateDirectory(metaInfoDirectory);
            using (SSOManifestXMLUtilities ssoManifestXMLUtilities = new SSOManifestXMLUtilities())
            {
                ssoManifestXMLUtilities.SerializeSSOManifestXMLFile(ssoManifestXMLData, Path.Combine(metaInfoDirectory, "SheetSetOrganizer.xml"));
            }
            LoadMasterSheetDataList();
            PopulateSheetsDataGridView();
        }

        /// <summary>A foreign sheet of the manifest as a sheet of the grid (its file is its plot file; never plotted).</summary>
        private ECSO_SheetData ConvertForeignSheetXMLData2SheetData(SSOManifestXMLData.ForeignSheetXMLData foreignSheetXMLData)
        {
            // The manifest keeps the path relative to the project root (".\...").
            string filePath = foreignSheetXMLData.FilePath.StartsWith(".") ? projectRoot + foreignSheetXMLData.FilePath.Substring(1) : foreignSheetXMLData.FilePath;
            string extension = Path.GetExtension(filePath);
            return new ECSO_SheetData
            {
                // Foreign sheets are listed under the "Foreign Sheets" entry of the sheet sets list, whose path is
                // the manifest's.
                DstFilePath = projectRoot + "\\_meta_info\\SheetSetOrganizer.xml",
                IsForeignSheet = true,
                AllowPlotting = false,
                PlotFilePath = filePath.Substring(0, filePath.Length - extension.Length),
                PlotFileExtension = extension,
                PlotFileCreateDate = foreignSheetXMLData.CreateDate,
                PlotFileModifiedDate = foreignSheetXMLData.ModifiedDate,
                ComponentRefId = foreignSheetXMLData.ComponentRefId,
                ComponentName = foreignSheetXMLData.ComponentName,
                OriginalComponentName = foreignSheetXMLData.ComponentName,
                SheetNumber = foreignSheetXMLData.SheetNumber,
                OriginalSheetNumber = foreignSheetXMLData.SheetNumber,
                SheetTitle = foreignSheetXMLData.SheetTitle,
                OriginalSheetTitle = foreignSheetXMLData.SheetTitle,
                SheetName = foreignSheetXMLData.SheetName,
                OriginalSheetName = foreignSheetXMLData.SheetName,
                SheetDescription = foreignSheetXMLData.SheetDescription,
                County1 = foreignSheetXMLData.County,
                RoadNumber = foreignSheetXMLData.RoadNumber
            };
        }
    }
}
