/*
 * Drives a sheet-by-sheet quantity takeoff from a dialog. On load it lists the drawing's view
 * frame groups, and selecting groups fills the grid with their view frames through a binding
 * source. Calculate takes the selected grid rows, runs the takeoff pipeline on each frame's
 * pay-item objects inside one transaction, and writes one row per object pay item to an Excel
 * workbook built from a template. The shared _viewFrameGroupInfo is filled on load and later used
 * to clip the chosen sheets. Errors are shown in message boxes and the form stays open; only a
 * successful run closes it.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using PELTELIN.Autodesk.Civil3D.QTOLibrary;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Reports;
using GalviVio.Data_Classes;
using GalviVio.Data_Loaders;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Reports.Core.Report_Data_Classes;
// The missing main class GalviVio is the takeoff engine (209's QuantityTakeoffManager, built here).
using TakeoffManager = QuantityTakeoffManagerCore.QuantityTakeoffManager;

namespace GalviVio.Forms
{
    public partial class QuantitiesBySheetForm : Form
    {
        /// <summary>
        /// Passed unchanged to the pay item XML loader for each object during the calculation.
        /// </summary>
        private readonly string _aecMergeFilePath;
        /// <summary>
        /// Both the tabulation definition XML and the Excel template are read from this folder. The
        /// subpath is appended directly, so the registry value must end with a separator.
        /// </summary>
        private readonly string _templatesDirectory = PELTELINAutoCADEnvironment.LocalDirectoryReg + @"Data\Templates\XLSX\Summary Reports\";
        /// <summary>
        /// Starts at the projects directory and changes only when the browse dialog returns OK;
        /// text typed into textBoxOutputDirectory is never read back.
        /// </summary>
        private string _fileOutputDirectory = PELTELINAutoCADEnvironment.ProjectsDirectoryReg;
        /// <summary>
        /// Shared by loading, which stores the group list in it, and by calculation, which uses it
        /// to clip the selected sheets.
        /// </summary>
        private readonly ViewFrameGroupInfo _viewFrameGroupInfo = new ViewFrameGroupInfo();

        public QuantitiesBySheetForm(string aecMergeFilePath)
        {
            _aecMergeFilePath = aecMergeFilePath;
            InitializeComponent();
        }

        /// <summary>
        /// A failure while reading the groups is reported, and the form still opens.
        /// </summary>
        private void QuantitiesBySheetForm_Load(object sender, EventArgs e)
        {
            try
            {
                LoadViewFrameGroupsListBox();
            }
            catch (Exception ex)
            {
                MessageBox.Show(@"Error Message: " + ex.Message, @"QuantitiesBySheetPalette_Load", MessageBoxButtons.OK, MessageBoxIcon.Error);       
            }
        }

        /// <summary>
        /// Clearing first keeps a repeated call from duplicating entries. The items are the group
        /// objects themselves, so later code casts SelectedItems back to ViewFrameGroupData.
        /// DisplayMember names their viewFrameGroupName member for the shown text, and the
        /// designer's Sorted setting orders the items by that text.
        /// </summary>
        public void LoadViewFrameGroupsListBox()
        {
            listBoxViewFrameGroups.Items.Clear();

            _viewFrameGroupInfo.ViewFrameGroupDataList = _viewFrameGroupInfo.LoadViewFrameGroups();
            foreach (ViewFrameGroupData viewFrameGroupData in _viewFrameGroupInfo.ViewFrameGroupDataList)
            {
                listBoxViewFrameGroups.Items.Add(viewFrameGroupData);
            }
            listBoxViewFrameGroups.DisplayMember = "viewFrameGroupName";
        }

        /// <summary>
        /// Every view frame of every selected group is appended to the binding source.
        /// AutoGenerateColumns is off, so only the two designer columns appear, and they are filled
        /// through their DataPropertyName values sheetNumber and viewFrameGroupName.
        /// </summary>
        private void LoadViewFramesDataGrid()
        {
            dataGridViewFrames.Rows.Clear();
            dataGridViewFrames.Refresh();

            foreach (var selectedItem in listBoxViewFrameGroups.SelectedItems)
            {
                ViewFrameGroupData viewFrameGroupData = (ViewFrameGroupData) selectedItem;
                
                foreach (ViewFrameData viewFrameData in viewFrameGroupData.viewFrameDataList)
                {
                    bindingSourceViewFrames.Add(viewFrameData);
                }
            }

            dataGridViewFrames.AutoGenerateColumns = false;
            dataGridViewFrames.DataSource = bindingSourceViewFrames;
            
            dataGridViewFrames.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader);
        }

        /// <summary>
        /// Runs the per-object takeoff for every entity listed in each chosen frame and returns one
        /// row per computed pay item, tagged with the frame's group name and sheet number. An
        /// object listed in two frames is computed once per frame and yields rows for each. Objects
        /// with no applicable pay item add nothing.
        /// </summary>
        private List<ViewFramePayItemData> ComputeQuantitiesBySheet(List<ViewFrameData> viewFramesList, List<string> selectedPayItemIds)
        {
            GalviVio.Data_Classes.QuantityTakeoffData quantityTakeoffData = new Data_Classes.QuantityTakeoffData();

            List<ViewFramePayItemData> viewFramePayItemDataList = new List<ViewFramePayItemData>();

            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            
            // The document lock and the transaction cover the clipping and all object reads.
            // Objects are opened for read only, and the transaction is never committed, so
            // anything written through it is discarded when it ends. An exception thrown inside,
            // such as the XML load failure below, still releases both.
            using (acDoc.LockDocument())
            using (Transaction acTrans = acDoc.TransactionManager.StartTransaction())
            {
                _viewFrameGroupInfo.ClipSheets(viewFramesList, acTrans);

                foreach (ViewFrameData viewFrameData in viewFramesList)
                {
                    foreach (ObjectId entityObjectId in viewFrameData.payitemObjectIds)
                    {
                        // The order of the loader calls below matters. The entity manager record
                        // is parsed from the XData loaded just before it, and the formula
                        // parameter overrides are applied only after the pay item XML has produced
                        // PayItemDataList.
                        DBObject dbObject = acTrans.GetObject(entityObjectId, OpenMode.ForRead);

                        QuantityTakeoffObjectData quantityTakeoffObjectData = new Data_Classes.QuantityTakeoffObjectData()
                        {
                            ObjectId = entityObjectId,
                            ObjectType = dbObject.GetType(),
                            ObjectTypeName = dbObject.GetType().Name,
                            ObjectHandle = dbObject.Handle.ToString()
                        };

                        // Load Entity Manager XData
                        QuantityTakeoffObjectDataLoader.LoadEntityManagerXData(dbObject, quantityTakeoffObjectData.EntityManagerXData);

                        // Load Entity Manager Information
                        GalviVio.Data_Loaders.EntityManagerDataLoader.LoadEntityManagerData(quantityTakeoffObjectData);

                        // Load Entity Geometry Information
                        QuantityTakeoffObjectDataLoader.LoadGeometryData(dbObject, quantityTakeoffObjectData);

                        // Load Entity Pay Item XData
                        QuantityTakeoffObjectDataLoader.LoadEntityPayItemXData(dbObject, quantityTakeoffObjectData.PayItemXData);

                        // Load Pay Item Formula Parameter Overrides
                        QuantityTakeoffObjectDataLoader.LoadPayItemFormulaParametersXData(dbObject, quantityTakeoffObjectData.FormulaParameterXData);

                        // Load PayItem XML Data
                        if (PayItemXmlDataLoader.LoadPayItemData(quantityTakeoffObjectData, selectedPayItemIds, _aecMergeFilePath))
                        {
                            // A true return from the loader counts as failure. It is logged, the
                            // global error flag is set and the whole calculation is aborted.
                            Utilities.WriteToLogFile(TakeoffManager.LogFilePath, "Unable to Load Pay Item XML File, Aborting Quantity Calculation");
                            TakeoffManager.ErrorsFound = true;
                            throw new Exception("Unable to Load Pay Item XML File, Aborting Quantity Calculation");
                        }

                        // Check to ensure at least one Applicable PayItem XML data record was found
                        if (quantityTakeoffObjectData.PayItemDataList.Count > 0)
                        {
                            // Apply FormulaParameterValues overrides to PayItemList
                            TakeoffManager.ApplyFormulaParameterOverrides(quantityTakeoffObjectData);

                            // Calculate Pay Item Quantities
                            TakeoffManager.ComputePayItemQuantities(quantityTakeoffObjectData);

                            // Add Quantity Takeoff Data to Dataset
                            quantityTakeoffData.QuantityTakeoffObjectsList.Add(quantityTakeoffObjectData); 
                        }
                        
                        // Quantities are copied as computed, without the two-place rounding used
                        // in the summary table.
                        foreach (PayItemData payItemData in quantityTakeoffObjectData.PayItemDataList)
                        {
                            ViewFramePayItemData viewFramePayItemData = new ViewFramePayItemData()
                            {
                                ViewFrameGroupName = viewFrameData.viewFrameGroupName,
                                SheetNumber = viewFrameData.sheetNumber,
                                PayItemId = payItemData.PayItemId,
                                PayItemDescription = payItemData.Description,
                                UnitOfMeasure = payItemData.ComputeMethodData.UnitOfMeasure,
                                Quantity = payItemData.ComputedQuantity
                            };
                                
                            viewFramePayItemDataList.Add(viewFramePayItemData);
                        }
                    }
                }
                acTrans.Dispose();
            }
            return viewFramePayItemDataList;
        }

        /// <summary>
        /// Builds the file paths from the template folder and the output folder, loads the column
        /// definition, writes the workbook and returns the .xlsx path. The timestamp has no zero
        /// padding, so 9:05:07 gives "Tabulation_of_Quantities (9hr 5min 7sec).xlsx".
        /// </summary>
        private string CreateQuantitiesBySheetSpreadsheet(List<ViewFramePayItemData> viewFramePayItemDataList)
        {
            string timestamp = $"({DateTime.Now.Hour}hr {DateTime.Now.Minute}min {DateTime.Now.Second}sec)";
            string tabulationOfQuantitiesDefinitionFilePath = _templatesDirectory + "Tabulation_of_QuantitiesSPM.xml";
            string excelTemplateFilePath = _templatesDirectory + "Tabulation_of_QuantitiesSPM.xlsx";
            string excelOutputFilePath = _fileOutputDirectory + @"\" + "Tabulation_of_Quantities " + timestamp + ".xlsx";
            string csvOutputFilePath = _fileOutputDirectory + @"\" + "Tabulation_of_Quantities " + timestamp + ".csv";

            TabulationOfQuantitiesDefinitionData tabulationOfQuantitiesDefinitionData = TabulationOfQuantitiesDefinitionDataLoader.GetTabulationOfQuantitiesDefinitionData
                (tabulationOfQuantitiesDefinitionFilePath);

            // The workbook is written before the row count is checked, so an empty list still
            // produces a file as well as the warning below.
            ExcelUtilities.CreateExcelFileFromTemplate(viewFramePayItemDataList, tabulationOfQuantitiesDefinitionData, 
                excelTemplateFilePath, excelOutputFilePath);

            if (viewFramePayItemDataList.Count > 0)
            {
                Cursor.Current = Cursors.Default;
            }
            else
            {
                MessageBox.Show(@"Unable to Calculate Quantity Takeoff!" + "\n\n" + @"Message: " + @"No Pay Items found within selected filter criteria.",
                    @"No Pay Items Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            return excelOutputFilePath;
        }
        
        /// <summary>
        /// Every selection change rebuilds the grid from the currently selected groups; errors are
        /// reported and do not close the form.
        /// </summary>
        private void listBoxViewFrameGroups_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                LoadViewFramesDataGrid();
            }
            catch (Exception ex)
            {
                MessageBox.Show(@"Error Message: " + ex.Message, @"listBoxViewFrameGroups_SelectedIndexChanged", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void buttonBrowseOutputDirectory_Click(object sender, EventArgs e)
        {
            folderBrowserDialogOutputDirectory.SelectedPath = _fileOutputDirectory;
            // The double comparison reduces to whether the dialog returned OK. On cancel, both the
            // text box and the output folder stay as they were.
            if (folderBrowserDialogOutputDirectory.ShowDialog() == DialogResult.OK == true)
            {
                textBoxOutputDirectory.Text = folderBrowserDialogOutputDirectory.SelectedPath;
                _fileOutputDirectory = folderBrowserDialogOutputDirectory.SelectedPath;
            }
        }

        /// <summary>
        /// Reads the frames from the selected grid rows, runs the takeoff with an empty pay item id
        /// list, writes the spreadsheet and optionally opens it. The form closes only after every
        /// step succeeds. On any exception the cursor is restored and the form stays open for
        /// another try.
        /// </summary>
        private void buttonCalculate_Click(object sender, EventArgs e)
        {
            List<ViewFrameData> viewFramesListSelected = new List<ViewFrameData>();

            List<string> payItemIdArray = new List<string>();

            Cursor.Current = Cursors.WaitCursor;

            try
            {
                // Each selected row's bound item is a ViewFrameData added in
                // LoadViewFramesDataGrid, so the cast holds while the grid stays bound to that
                // binding source.
                foreach (DataGridViewRow selectedRow in dataGridViewFrames.SelectedRows)
                {
                    var viewFrame = (ViewFrameData)selectedRow.DataBoundItem;
                    viewFramesListSelected.Add(viewFrame);
                }
                List<ViewFramePayItemData> viewFramePayItemDataList = ComputeQuantitiesBySheet(viewFramesListSelected, payItemIdArray);
                string excelOutputFilePath = CreateQuantitiesBySheetSpreadsheet(viewFramePayItemDataList);
                Cursor.Current = Cursors.Default;
                
                MessageBox.Show(@"Tabulation of Quantities Excel File Successfully Created!" + "\n\n" + @"Output Location: " + excelOutputFilePath, @"Tabulation of Quantities",
                    MessageBoxButtons.OK, MessageBoxIcon.Information);

                if (checkBoxOpenOutputFile.Checked)
                {
                    ExcelUtilities.OpenExcelSpreadsheet(excelOutputFilePath);
                }

                Close();
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                
                MessageBox.Show(@"Unable to Calculate Quantity Takeoff!" + "\n\n" + @"Message: " + ex.Message, @"buttonCalculate_Click",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);                   
            }
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
