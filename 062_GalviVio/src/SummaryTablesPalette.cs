/*
 * Collects quantity takeoff options from the palette's controls, checks them, runs the takeoff
 * engine and writes one Excel workbook per selected summary table, plus a CSV file when asked. A
 * click on the create button first confirms any non-default pay item file, then calls
 * IsValidUserInput, and only on success calls CreateSummaryTables. CreateSummaryTables reads the
 * form through GetSummaryTablesPaletteData, fills a QuantityTakeoffData through TakeoffManager,
 * turns it into rows, and passes those rows to each selected table's template. Two fields carry
 * state between handlers: _aecMergeFilePath, set by the constructor and the File menu items, and
 * _fileOutputDirectory, set by the folder browser. Index 0 of the alignment combo box is treated
 * everywhere as "no baseline chosen".
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.IO;
using GalviVio.Data_Classes;
using GalviVio.Data_Loaders;
using Autodesk.Civil.DatabaseServices;
using SummaryTableDefinitionDataLoader = PELTELIN.CADD.Reports.Core.Data_Loaders.SummaryTableDefinitionDataLoader;
// The missing main class GalviVio is the takeoff engine (209's QuantityTakeoffManager, built here).
using TakeoffManager = QuantityTakeoffManagerCore.QuantityTakeoffManager;
// The summary rows are 208's loader's (the fuller copy, built here).
using SummaryTableDataLoader = QuantityTakeoffManager.SummaryTableDataLoader;

namespace GalviVio
{
	public partial class SummaryTablesPalette : System.Windows.Forms.UserControl
	{
		#region Member_Variables
		/// <summary>
		/// Every template workbook and definition XML opened in CreateSummaryTables is this string
		/// plus a bare file name. The concatenation inserts no separator before "Data", so the
		/// registry-derived directory is expected to end with one.
		/// </summary>
		private readonly string _templatesDirectory = PELTELIN.CADD.Civil3D.Core.PELTELINAutoCADEnvironment.LocalDirectoryReg + 
                                                    @"Data\Templates\XLSX\Summary Reports\";

        // Default to PELTELIN's User Projects directory if registry key doesn't exist.
        private string _fileOutputDirectory = PELTELIN.CADD.Civil3D.Core.PELTELINAutoCADEnvironment.ProjectsDirectoryReg;

        // Keep track of current pay item template path being used.
        private string _aecMergeFilePath;
		
		#endregion

        /// <summary>
        /// The path passed in is the pay item file that every later takeoff runs against. It stays
        /// in force until one of the File &gt; Load menu items replaces it.
        /// </summary>
        public SummaryTablesPalette(string aecMergeFilePathIn)
        {
            // InitializeComponent creates folderBrowserDialog and the other controls, so it has to
            // run before the lines below touch them; reversing the order would dereference null
            // fields.
            InitializeComponent();
            this._aecMergeFilePath = aecMergeFilePathIn;
            // Only the dialog is seeded with the default directory. txtFileOutputDirectory starts
            // empty, so IsValidUserInput rejects a run until the user browses or types a folder.
            this.folderBrowserDialog.SelectedPath = this._fileOutputDirectory;
        }

		#region Public_Instance_Methods
        /// <summary>
		/// Loads alignment combo box drop down list.
		/// </summary>
		public void LoadAlignmentComboBoxes()
		{
			// Any failure in here, including setting SelectedIndex to 0 on an empty list (which
			// throws ArgumentOutOfRangeException), ends in the generic message below. In that case
			// the combo box can be left cleared.
			try
			{
				// The order of this list fixes the combo box indexes. GetSummaryTablesPaletteData
				// and IsValidUserInput both treat index 0 as no selection, so the first entry
				// returned plays the placeholder role.
				List<AlignmentData> alignments = Utilities.GetComboBoxAlignmentData();
				// Clearing also removes the "<None>" entry placed by InitializeComponent, so
				// whatever sits at index 0 afterwards comes only from the returned list.
				this.comboBoxBaselineAlignments.Items.Clear();

				foreach (AlignmentData aliData in alignments)
				{
					// The items stored are AlignmentData objects, not strings, which is why
					// GetSummaryTablesPaletteData can cast SelectedItem straight back to
					// AlignmentData.
					this.comboBoxBaselineAlignments.Items.Add(aliData);
				}

				// The combo shows each item's Name property. btnSelectBaselineAlignment_Click
				// searches this displayed text with FindStringExact, so both places depend on the
				// same property.
				this.comboBoxBaselineAlignments.DisplayMember = "Name";
				// Each reload resets the selection to index 0. Because the DropDown handler also
				// reloads, opening the list discards whatever alignment was chosen before,
				// including one picked graphically.
				this.comboBoxBaselineAlignments.SelectedIndex = 0;
			}
			catch
			{
				// The exception is swallowed without its message, and callers get no signal that
				// the load failed.
				MessageBox.Show("Unable to Load Summary Table Alignment ComboBox", "LoadAlignmentComboBoxes",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
        }

        /// <summary>
		/// Gets quantity takeoff table palette data and returns SummaryTablesPaletteData object.
		/// </summary>
		/// <returns>Returns SummaryTablesPaletteData.</returns>
		public SummaryTablesPaletteData GetSummaryTablesPaletteData()
		{ 
			// A fresh object is built on every call and returned even when an exception interrupts
			// filling it. Flags not reached keep their default values.
			SummaryTablesPaletteData summaryTablesPaletteData = new SummaryTablesPaletteData();

			try
			{
                // Only an index above 0 stores a baseline. Index 0 and -1 (text typed with no item
                // chosen) both leave BaselineAlignmentData unset.
                if (this.comboBoxBaselineAlignments.SelectedIndex > 0)
				{
					// The cast succeeds because LoadAlignmentComboBoxes adds only AlignmentData
					// objects. If the combo still held the string "<None>" from
					// InitializeComponent, only index 0 would exist, and this branch is never
					// reached for it.
					summaryTablesPaletteData.BaselineAlignmentData = (AlignmentData)this.comboBoxBaselineAlignments.SelectedItem;
				}

				// SelectionMode is MultiExtended, so several tables can be selected with Shift or
				// Ctrl. Each selected string is matched exactly, case included, against the
				// entries added in InitializeComponent. Renaming an entry there without changing
				// the same text here means no flag is set for it and that table is silently
				// skipped.
				foreach (string summaryTableOption in this.listBoxSummaryTables.SelectedItems)
				{
					if (summaryTableOption == "Summary of Permanent Barriers")
					{
						// The list text "Summary of Permanent Barriers" maps to the flag named
						// BarrierWallsChecked; CreateSummaryTables reads that same flag to build
						// the permanent barrier workbook.
						summaryTablesPaletteData.BarrierWallsChecked = true;
					}
					else if (summaryTableOption == "Summary of Curb and Traffic Separators")
					{
						summaryTablesPaletteData.CurbAndTrafficSeparatorsChecked = true;
					}
					else if (summaryTableOption == "Summary of Ditch Pavement")
					{
						summaryTablesPaletteData.DitchPavementChecked = true;
					}
					else if (summaryTableOption == "Summary of Driveways")
					{
						summaryTablesPaletteData.DrivewaysChecked = true;
					}
					else if (summaryTableOption == "Summary of Edgedrain")
					{
						summaryTablesPaletteData.EdgedrainChecked = true;
					}
					else if (summaryTableOption == "Summary of Erosion Control")
					{
						summaryTablesPaletteData.ErosionControlChecked = true;
					}
					else if (summaryTableOption == "Summary of Fencing")
					{
						summaryTablesPaletteData.FencingChecked = true;
					}
					else if (summaryTableOption == "Summary of French Drain")
					{
						summaryTablesPaletteData.FrenchDrainChecked = true;
					}
					else if (summaryTableOption == "Summary of Guardrail")
					{
						summaryTablesPaletteData.GuardrailChecked = true;
					}
					else if (summaryTableOption == "Summary of Mailboxes")
					{
						summaryTablesPaletteData.MailboxesChecked = true;
					}
					else if (summaryTableOption == "Summary of Misc. Asphalt")
					{
						summaryTablesPaletteData.MiscAsphaltChecked = true;
					}
					else if (summaryTableOption == "Summary of Pavement")
					{
						summaryTablesPaletteData.PavementChecked = true;
					}
					else if (summaryTableOption == "Summary of Pedestrian Longitudinal Channelizing Devices")
					{
						summaryTablesPaletteData.PedestrianLCDChecked = true;
					}
					else if (summaryTableOption == "Summary of Performance Turf")
					{
						summaryTablesPaletteData.PerformanceTurfChecked = true;
					}
					else if (summaryTableOption == "Summary of Permanent Crash Cushions")
					{
						// Exact comparison keeps this entry apart from the longer crash cushion
						// entry below with the year suffix, so each sets its own flag even though
						// one label is a prefix of the other.
						summaryTablesPaletteData.PermanentCrashCushionsChecked = true;
					}
					else if (summaryTableOption == "Summary of Permanent Crash Cushions 2019")
					{
						summaryTablesPaletteData.PermanentCrashCushions2019Checked = true;
					}
					else if (summaryTableOption == "Summary of Railing")
					{
						summaryTablesPaletteData.RailingChecked = true;
					}
					else if (summaryTableOption == "Summary of Sidewalk")
					{
						summaryTablesPaletteData.SideWalkChecked = true;
					}
					else if (summaryTableOption == "Summary of Temporary Crash Cushions")
					{
						summaryTablesPaletteData.TemporaryCrashCushionsChecked = true;
					}
					else if (summaryTableOption == "Summary of Trench Drain")
					{
						summaryTablesPaletteData.TrenchDrainChecked = true;
					}
					else if (summaryTableOption == "Summary of Turnouts")
					{
						summaryTablesPaletteData.TurnoutsChecked = true;
					}
					else if (summaryTableOption == "Summary of Underdrain")
					{
						summaryTablesPaletteData.UnderdrainChecked = true;
					}
					else if (summaryTableOption == "Summary of Utility Adjustments")
					{
						summaryTablesPaletteData.UtilityAdjustmentsChecked = true;
					}
				}

                // Calculation options.
                summaryTablesPaletteData.OutputFileDirectory = this.txtFileOutputDirectory.Text;
                // The output directory above is copied exactly as typed. Its existence is checked
                // only in IsValidUserInput, which the button handler runs before this method is
                // reached through CreateSummaryTables.
                summaryTablesPaletteData.IncludeEntityManagerObjects = this.checkBoxIncludeEntityManagerObjects.Checked;
                summaryTablesPaletteData.IncludeDrainageObjects = this.checkBoxIncludeDrainageObjects.Checked;
                summaryTablesPaletteData.IncludeNonAlignmentAssociatedObjects = this.checkBoxIncludeNonAlignmentAssociatedObjects.Checked;
                summaryTablesPaletteData.IncludeXrefFiles = this.checkBoxIncludeXrefFiles.Checked;
                // checkBoxOutputUpperCase is hidden and disabled in InitializeComponent and starts
                // checked. Nothing shown here changes it, so this value stays true and is later
                // passed to SummaryTableDataLoader.GetSummaryTableData.
                summaryTablesPaletteData.OutputUpperCase = this.checkBoxOutputUpperCase.Checked;

                // Output options.
                summaryTablesPaletteData.CreateCsvFiles = this.checkBoxCreateCSVFiles.Checked;
                // Opening is applied per workbook in CreateSummaryTables, right after each file is
                // written, not once at the end.
                summaryTablesPaletteData.OpenOutputFiles = this.checkBoxOpenOutputFiles.Checked;
			}
			catch (Exception ex)
			{
				// The user is told about the failure, but the partly filled object is still
				// returned below, so CreateSummaryTables carries on with whatever flags were set
				// before the exception.
				MessageBox.Show("Unable to load User Selection data!" + '\n' + '\n' +
					"Message: " + ex.Message, "GetSummaryTablesPaletteData", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}

			// This is the only return, so callers always get a non-null object.
			return summaryTablesPaletteData;
		}

		#endregion
		
		#region Private_Instance_Methods

        /// <summary>
		/// Determines if the current user input is valid.
		/// </summary>
		/// <returns>A boolean indicating if the user input is valid.</returns>
		private bool IsValidUserInput()
		{
			// The checks run in a fixed order, and the first failure shows one warning and returns
			// false. A user with several problems therefore sees them one click at a time.
			try
			{
				// Using <= 0 rejects both the index-0 placeholder and -1, which the default
				// editable combo box reports when text is typed without choosing an item.
				if (this.comboBoxBaselineAlignments.SelectedIndex <= 0)
				{
					MessageBox.Show("Warning: Baseline Alignment not selected!" + '\n' + '\n' +
						"Please select Baseline Alignment and try again.", "Create Summary Tables", 
						MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

					return false;
				}

                // Nothing is checked about which tables are chosen, only that at least one is, so
                // a later run always reaches at least one table block.
                if (this.listBoxSummaryTables.SelectedItems.Count <= 0)
				{
					MessageBox.Show("Warning: No Summary Tables selected for creation!" + '\n' + '\n' +
						"Please select at least one Summary Table option and try again.", "Create Summary Tables", 
						MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

					return false;
				}

                // Directory.Exists returns false for an empty string, so the initially empty
                // output box fails here until a folder is chosen.
                if (!Directory.Exists(this.txtFileOutputDirectory.Text))
                {
                    MessageBox.Show("Warning: Excel file output directory not found!" + '\n' + '\n' +
                        "Please select an Excel file output directory and try again.", "Create Summary Tables", 
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

                    return false;
                }

				// At least one of the three source types must be included.
				// checkBoxIncludeXrefFiles is not part of this rule, so checking it alone is not
				// enough.
				if (!this.checkBoxIncludeEntityManagerObjects.Checked && !this.checkBoxIncludeNonAlignmentAssociatedObjects.Checked 
					&& !this.checkBoxIncludeDrainageObjects.Checked)
				{
					MessageBox.Show("Warning: You must check at least one item type to include from the Output Options!" + '\n' + '\n' +
						"Please check either Entity Manager, Non-Alignment Associated, or Drainage items to include in your output.", 
						"Quantity Takeoff Reports", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

					return false;
				}
            }
			catch (Exception exp)
			{
				// Any exception thrown while validating counts as invalid input, so
				// CreateSummaryTables is not run.
				MessageBox.Show("Unable to validate user input!" + '\n' + '\n' +
					"Message: " + exp.Message, "Create Summary Tables", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return false;
			}

			// Reached only when every check above passed without throwing.
			return true;
		}

        /// <summary>
        /// Creates summary tables based on user selection.
        /// </summary>
		private void CreateSummaryTables()
		{
			// The four name variables live outside the try so the catch can report them. Each
			// table block overwrites them first, so the error message names the files of the table
			// being built when the failure happened. If the failure comes before any block, they
			// are still empty.
			string templateDefFileName = "";
			string templateFileName = "";
			string excelOutputFileName = "";
			string csvOutputFileName = "";
			// This object is handed empty to ComputeQuantityTakeoff and then to
			// GetSummaryTableData, so it carries the takeoff results from the first call to the
			// second.
			QuantityTakeoffData quantityTakeOffData = new QuantityTakeoffData();
			// The list is passed to ComputeQuantityTakeoff and is not read again in this method.
			List<string> dynamicDataFields = new List<string>();

			try
			{
				// The wait cursor is reset on both the success path and the catch path below, so
				// leaving this method restores the default cursor either way.
				System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

				// Get the user form data before executing methods.
                SummaryTablesPaletteData summaryTablesPaletteData = this.GetSummaryTablesPaletteData();

				// Compute the quantity takeoff based on user form input.
                TakeoffManager.ComputeQuantityTakeoff(summaryTablesPaletteData, 
                    quantityTakeOffData, "SummaryTable", dynamicDataFields, this._aecMergeFilePath);

                // Load the template data into an object for later reference.
                List<PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData> summaryTablesData = 
                    SummaryTableDataLoader.GetSummaryTableData(quantityTakeOffData,
                    summaryTablesPaletteData.OutputUpperCase);

                // resultsDir always ends in the platform separator, so each block appends a bare
                // file name. For a directory typed as "C:\Out" the prefix becomes "C:\Out\".
                string sep = Path.DirectorySeparatorChar.ToString();
                string resultsDir = summaryTablesPaletteData.OutputFileDirectory + sep;

				// Append time to end of file name to avoid overwrites.
                string time = "(" + DateTime.Now.Hour.ToString() + "hr " +
                              DateTime.Now.Minute.ToString() + "min " +
                              DateTime.Now.Second.ToString() + "sec)";

				//---------------------------------------------------------------------------------------------
				// Create Permanent Barrier Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.BarrierWallsChecked)
				{
					// The time stamp holds only hour, minute and second, with no zero padding. A
					// run at 14:05:09 gives "Summary_of_Permanent_Barriers (14hr 5min 9sec).xlsx".
					// Every file of one run shares that one stamp, and the three parts come from
					// three separate DateTime.Now reads.
					templateFileName = this._templatesDirectory + "Summary_of_Permanent_Barriers.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Permanent_Barriers.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Permanent_Barriers " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Permanent_Barriers " + time + ".csv";

                    // The plain definition loader reads only the XML. Other blocks use the
                    // expanded loader, which also takes the template workbook.
                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDef =
                        SummaryTableDefinitionDataLoader.GetSummaryTableDefinitionData(templateDefFileName);

					// The CSV is written before the workbook. A failure in the Excel step
					// therefore leaves the CSV behind, and the catch reports the workbook name.
					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, tableDef, csvOutputFileName);
					}

                    // Every block passes the same full row list from this one takeoff run, paired
                    // with the definition and template for its own table.
                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        tableDef, templateFileName, excelOutputFileName);

					// The workbook is opened as soon as it is written. If several tables are
					// selected, each opens in turn before the next one is built.
					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Curb and Traffic Separator Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.CurbAndTrafficSeparatorsChecked)
				{
                    // Curb and traffic separators follow the same plain-definition pattern as the
                    // barrier block: CSV, then workbook, then optional open, with no column
                    // pruning.
                    templateFileName = this._templatesDirectory + "Summary_of_Curb_and_Traffic_Separators.xlsx";
                    templateDefFileName = this._templatesDirectory + "Summary_of_Curb_and_Traffic_Separators.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Curb_and_Traffic_Separators " + time + ".xlsx";
                    csvOutputFileName = resultsDir + "Summary_of_Curb_and_Traffic_Separators " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDef =
                        SummaryTableDefinitionDataLoader.GetSummaryTableDefinitionData(templateDefFileName);

                    if (summaryTablesPaletteData.CreateCsvFiles)
                    {
                        Utilities.CreateCSVFile(summaryTablesData, tableDef, csvOutputFileName);
                    }

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        tableDef, templateFileName, excelOutputFileName);

                    if (summaryTablesPaletteData.OpenOutputFiles)
                    {
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
                    }
				}

				//---------------------------------------------------------------------------------------------
				// Create Ditch Pavement Summary Report.
				//---------------------------------------------------------------------------------------------
                if (summaryTablesPaletteData.DitchPavementChecked)
				{
					// This table's file names carry the "_Expanded" suffix, and its definition
					// comes from the expanded loader, which is given both the XML and the template
					// path.
					templateFileName = this._templatesDirectory + "Summary_of_Ditch_Pavement_Expanded.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Ditch_Pavement_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Ditch_Pavement_Expanded " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Ditch_Pavement_Expanded " + time + ".csv";

                    // The expanded definition is passed to CreateExcelFileFromTemplate and, in
                    // some blocks, to RemoveUnusedColumns. Both take the same definition object,
                    // so the same definition drives both building and pruning the workbook.
                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    // Pruning works on the file already written, so it must come after
                    // CreateExcelFileFromTemplate and before the workbook is opened for the user.
                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Driveways Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.DrivewaysChecked)
				{
					// Driveways use the expanded definition followed by column pruning, the same
					// sequence as ditch pavement.
					templateFileName = this._templatesDirectory + "Summary_of_Driveways_Expanded.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Driveways_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Driveways_Expanded " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Driveways_Expanded " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Edgedrain Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.EdgedrainChecked)
				{
					// Edgedrain loads an expanded definition but its file names have no
					// "_Expanded" suffix.
					templateFileName = this._templatesDirectory + "Summary_of_Edgedrain.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Edgedrain.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Edgedrain " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Edgedrain " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    // Unlike ditch pavement and driveways, this block does not call
                    // RemoveUnusedColumns, so the workbook keeps every template column.
                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Erosion Control Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.ErosionControlChecked)
				{
					// Erosion control uses the expanded definition and prunes unused columns after
					// writing the workbook.
					templateFileName = this._templatesDirectory + "Summary_of_Erosion_Control.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Erosion_Control.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Erosion_Control " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Erosion_Control " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Fencing Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.FencingChecked)
				{
					// Fencing uses the plain XML-only definition and no pruning.
					templateFileName = this._templatesDirectory + "Summary_of_Fencing.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Fencing.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Fencing " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Fencing " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDef =
                        SummaryTableDefinitionDataLoader.GetSummaryTableDefinitionData(templateDefFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, tableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        tableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create French Drain Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.FrenchDrainChecked)
				{
					// French drain follows the expanded pattern with column pruning.
					templateFileName = this._templatesDirectory + "Summary_of_French_Drain_Expanded.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_French_Drain_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_French_Drain_Expanded " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_French_Drain_Expanded " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Guardrail Summary Report.
				//---------------------------------------------------------------------------------------------
                if (summaryTablesPaletteData.GuardrailChecked)
				{
                    // Guardrail follows the expanded pattern with column pruning.
                    templateFileName = this._templatesDirectory + "Summary_of_Guardrail_Expanded.xlsx";
                    templateDefFileName = this._templatesDirectory + "Summary_of_Guardrail_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Guardrail_Expanded " + time + ".xlsx";
                    csvOutputFileName = resultsDir + "Summary_of_Guardrail_Expanded " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

                    if (summaryTablesPaletteData.CreateCsvFiles)
                    {
                        Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
                    }

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

                    if (summaryTablesPaletteData.OpenOutputFiles)
                    {
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
                    }
				}

				//---------------------------------------------------------------------------------------------
				// Create Mailboxes Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.MailboxesChecked)
				{
					// Mailboxes load an expanded definition but skip RemoveUnusedColumns.
					templateFileName = this._templatesDirectory + "Summary_of_Mailboxes.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Mailboxes.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Mailboxes " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Mailboxes " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Creates Misc Asphalt Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.MiscAsphaltChecked)
				{
					// Misc asphalt is the only table built through the "2" variants of both the
					// definition loader and the workbook writer.
					templateFileName = this._templatesDirectory + "Summary_of_Misc_Asphalt.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Misc_Asphalt.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Misc_Asphalt " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Misc_Asphalt " + time + ".csv";

                    // GetExpandedSummaryTableDefinitionData2 replaces the loader used by the other
                    // expanded tables. Its result is still of type
                    // ExpandedSummaryTableDefinitionData, so the CSV and pruning calls stay the
                    // same.
                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData2(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    // The writer is paired with the "2" definition loader above. Changing only one
                    // of the two calls would split this table from its matching counterpart.
                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate2(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    // Pruning still uses the shared RemoveUnusedColumns on the workbook that
                    // CreateExcelFileFromTemplate2 just wrote.
                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Creates Pavement Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.PavementChecked)
				{
					// Pavement uses the plain XML-only definition and no pruning.
					templateFileName = this._templatesDirectory + "Summary_of_Pavement.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Pavement.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Pavement " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Pavement " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDef =
                        SummaryTableDefinitionDataLoader.GetSummaryTableDefinitionData(templateDefFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, tableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        tableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Pedestrian Channelizing Devices Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.PedestrianLCDChecked)
				{
					// Pedestrian longitudinal channelizing devices load an expanded definition
					// without the "_Expanded" file suffix and without pruning.
					templateFileName = this._templatesDirectory + "Summary_of_Pedestrian_Longitudinal_Channelizing_Devices.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Pedestrian_Longitudinal_Channelizing_Devices.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Pedestrian_Longitudinal_Channelizing_Devices " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Pedestrian_Longitudinal_Channelizing_Devices " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Permanent Crash Cushions Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.PermanentCrashCushionsChecked)
				{
					// The base permanent crash cushion table uses the expanded loader without
					// pruning. Its dated counterpart below uses the plain loader, so the two
					// differ in more than the template file.
					templateFileName = this._templatesDirectory + "Summary_of_Permanent_Crash_Cushions.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Permanent_Crash_Cushions.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Permanent_Crash_Cushions " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Permanent_Crash_Cushions " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Permanent Crash Cushions 2019 Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.PermanentCrashCushions2019Checked)
				{
					// This crash cushion table has its own flag, template and output names. It
					// uses the plain XML-only definition.
					templateFileName = this._templatesDirectory + "Summary_of_Permanent_Crash_Cushions_2019.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Permanent_Crash_Cushions_2019.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Permanent_Crash_Cushions_2019 " + time + ".xlsx";
                    csvOutputFileName = resultsDir + "Summary_of_Permanent_Crash_Cushions_2019 " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDef =
                        SummaryTableDefinitionDataLoader.GetSummaryTableDefinitionData(templateDefFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, tableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        tableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Railing Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.RailingChecked)
				{
					// Railing follows the expanded pattern with column pruning.
					templateFileName = this._templatesDirectory + "Summary_of_Railing_Expanded.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Railing_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Railing_Expanded " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Railing_Expanded " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Sidewalk Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.SideWalkChecked)
				{
					// Sidewalk loads an expanded definition and prunes columns, although its file
					// names have no "_Expanded" suffix.
					templateFileName = this._templatesDirectory + "Summary_of_Sidewalk.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Sidewalk.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Sidewalk " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Sidewalk " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Temporary Crash Cushions Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.TemporaryCrashCushionsChecked)
				{
					// Temporary crash cushions load an expanded definition without pruning.
					templateFileName = this._templatesDirectory + "Summary_of_Temporary_Crash_Cushions.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Temporary_Crash_Cushions.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Temporary_Crash_Cushions " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Temporary_Crash_Cushions " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Trench Drain Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.TrenchDrainChecked)
				{
					// Trench drain loads an expanded definition with the "_Expanded" suffix but
					// does not prune columns.
					templateFileName = this._templatesDirectory + "Summary_of_Trench_Drain_Expanded.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Trench_Drain_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Trench_Drain_Expanded " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Trench_Drain_Expanded " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Turf Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.PerformanceTurfChecked)
				{
					// The list entry "Summary of Performance Turf" produces files named for turf
					// and prepared soil. This block also runs after trench drain, not where the
					// entry sits in the list. Since all blocks share one try, an exception in an
					// earlier block stops this one and every later block.
					templateFileName = this._templatesDirectory + "Summary_of_Turf_and_Prepared_Soil_Expanded.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Turf_and_Prepared_Soil_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Turf_and_Prepared_Soil_Expanded " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Turf_and_Prepared_Soil_Expanded " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Turnouts Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.TurnoutsChecked)
				{
					// Turnouts follow the expanded pattern with column pruning.
					templateFileName = this._templatesDirectory + "Summary_of_Turnouts_Expanded.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Turnouts_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Turnouts_Expanded " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Turnouts_Expanded " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Underdrain Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.UnderdrainChecked)
				{
					// Underdrain follows the expanded pattern with column pruning.
					templateFileName = this._templatesDirectory + "Summary_of_Underdrain_Expanded.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Underdrain_Expanded.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Underdrain_Expanded " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Underdrain_Expanded " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData expandedtableDef =
                        SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(templateDefFileName, templateFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, expandedtableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        expandedtableDef, templateFileName, excelOutputFileName);

                    PELTELIN.CADD.Reports.ExcelUtilities.RemoveUnusedColumns(expandedtableDef, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				//---------------------------------------------------------------------------------------------
				// Create Utility Adjustment Summary Report.
				//---------------------------------------------------------------------------------------------
				if (summaryTablesPaletteData.UtilityAdjustmentsChecked)
				{
					// Utility adjustments use the plain XML-only definition. As the last block, it
					// runs only if every earlier selected table finished without throwing.
					templateFileName = this._templatesDirectory + "Summary_of_Utility_Adjustments.xlsx";
					templateDefFileName = this._templatesDirectory + "Summary_of_Utility_Adjustments.xml";
                    excelOutputFileName = resultsDir + "Summary_of_Utility_Adjustments " + time + ".xlsx";
					csvOutputFileName = resultsDir + "Summary_of_Utility_Adjustments " + time + ".csv";

                    PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDef =
                        SummaryTableDefinitionDataLoader.GetSummaryTableDefinitionData(templateDefFileName);

					if (summaryTablesPaletteData.CreateCsvFiles)
					{
						Utilities.CreateCSVFile(summaryTablesData, tableDef, csvOutputFileName);
					}

                    PELTELIN.CADD.Reports.ExcelUtilities.CreateExcelFileFromTemplate(summaryTablesData,
                        tableDef, templateFileName, excelOutputFileName);

					if (summaryTablesPaletteData.OpenOutputFiles)
					{
                        PELTELIN.CADD.Reports.ExcelUtilities.OpenExcelSpreadsheet(excelOutputFileName);
					}
				}

				// The cursor is restored before the modal box, so the user does not see a wait
				// cursor while the dialog waits for input.
				System.Windows.Forms.Cursor.Current = Cursors.Default; // Undo wait cursor.

				// Reached only if no selected table threw. IsValidUserInput has already ensured at
				// least one table was selected.
				MessageBox.Show("Summary Table File(s) Successfully Created!" + '\n' + '\n' +
					"Output Location: " + resultsDir, "Create Summary Tables", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			catch (Exception ex)
			{
				// The cursor is also restored here, because an exception skips the reset on the
				// success path.
				System.Windows.Forms.Cursor.Current = Cursors.Default; // Undo wait cursor.

				// The four names are the last ones assigned, which points to the table that
				// failed. Workbooks finished before the failure remain on disk.
				MessageBox.Show("Unable to Create Summary Table file!" + '\n' + '\n' +
					"Message: " + ex.Message + '\n' + '\n' + 
					"Template File Name: " + templateFileName + '\n' + '\n' + 
					"Template Definition File Name: " + templateDefFileName + '\n' + '\n' + 
					"Excel Output File Name: " + excelOutputFileName + '\n' + '\n' + 
					"CSV Output File Name: " + csvOutputFileName, "Create Summary Tables", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
        }

		#endregion

		#region Event_Handlers
		/// <summary>
		/// For PELTELIN Civil3D Stormwater Quantity Takeoff Project, occurs when the summary tables Palette is loaded.
		/// </summary>
		/// <param name="sender">A System.Object that contains the event data.</param>
		/// <param name="e">An System.EventArgs that contains the event data.</param>
		private void SummaryTablesPalette_Load(System.Object sender, System.EventArgs e)
		{
			try
			{
				// Filling the combo box at load gives it real alignment entries before the user
				// first opens it or presses the pick button.
				this.LoadAlignmentComboBoxes();
			}
			catch (Exception ex)
			{
				MessageBox.Show("Error Message: " + ex.Message,
					"SummaryTablesPalette_Load", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// For PELTELIN Civil3D Stormwater Quantity Takeoff Project, occurs when the user clicks on
        /// the pick alignment button.
		/// </summary>
		/// <param name="sender">A object that contains the event data.</param>
		/// <param name="e">An System.EventArgs that contains the event data.</param>
		private void btnSelectBaselineAlignment_Click(object sender, EventArgs e)
		{
			try
			{
                // Selected alignment in this project.
                Alignment selectedAlignment = Utilities.SelectAlignment();

                // Make sure an alignment was picked.
                if (selectedAlignment != null)
                {
                    // FindStringExact compares against the displayed Name text without regard to
                    // case and returns the first match, or -1 when there is none. The >= 1 test
                    // below leaves the selection unchanged both for -1 and for a match on the
                    // index-0 placeholder.
                    int alignmentIndex =
                        this.comboBoxBaselineAlignments.FindStringExact(selectedAlignment.Name);

                    // Were we able to find him in the list?
                    if (alignmentIndex >= 1)
                    {
                        // Set the combobox to the alignment the user just picked.
                        this.comboBoxBaselineAlignments.SelectedIndex = alignmentIndex;
                    }
                }
			}
			catch (Exception ex)
			{
				// Failures from the graphical pick are reported here, and the current combo
				// selection is left as it was.
				MessageBox.Show("Error Message: " + ex.Message,
					"btnSelectBaselineAlignment_Click", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Lets the user browse for the output folder. The text box and the remembered folder are
		/// updated together only when the dialog is accepted.
		/// </summary>
		private void btnDirectoryLookup_Click(object sender, EventArgs e)
		{
            // The dialog opens at the last folder accepted through it, not at whatever the user
            // may have typed into the text box since then.
            this.folderBrowserDialog.SelectedPath = this._fileOutputDirectory;

			if (this.folderBrowserDialog.ShowDialog() == DialogResult.OK)
			{
				// The text box is what GetSummaryTablesPaletteData and IsValidUserInput read, so
				// this assignment is what makes a browsed folder take effect.
				this.txtFileOutputDirectory.Text = this.folderBrowserDialog.SelectedPath;
                // Cancelling the dialog skips both assignments, so the text box and the remembered
                // folder keep their earlier values.
                this._fileOutputDirectory = this.folderBrowserDialog.SelectedPath; // Keep track for opening next folder browser instance.
			}
		}
		/// <summary>
		/// For PELTELIN Civil3D Stormwater Quantity Takeoff Project, occurs when the user clicks the create summary tables button.
		/// </summary>
		/// <param name="sender">An System.Object that contains the event data.</param>
		/// <param name="e">An System.EventArgs that contains the event data.</param>
		private void btnCreateSummaryTables_Click(System.Object sender, System.EventArgs e)
		{
            // If user is not using default pay item file, prompt before accepting.
            if (this._aecMergeFilePath != TakeoffManager.DefaultAecMergeFilePath)
            {
                // C# string != compares values exactly and is case-sensitive, so the same file
                // written with different case or separators still triggers this warning. Choosing
                // Cancel returns before validation and before the event-message step below.
                if (MessageBox.Show("Warning: You are about to run the Quantity Takeoff Manager against a legacy pay item data source." + '\n' + '\n' +
                    this._aecMergeFilePath + '\n' + '\n' +
                    "Calculating quantities against a legacy AECMERGE.xml file my not be compatible with the current PELTELIN design standards, pay items, and other project delivery requirements." + '\n' + '\n' +
                    "Note: Please use this option with care and at your own risk as you will not be working with the latest standards or requirements!" + '\n' + '\n' + 
                    "Do you still wish to calculate quantities against this legacy pay item file?" + '\n' + '\n' +
                    "(If Not, please select the \"Load->Current Pay Item File\" option under the \"File\" dropdown menu to reset the pay item data source to the current default.)",
                    "Compute Quantity Takeoff", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) 
                    == DialogResult.Cancel)
                {
                    // Leaving here also skips writing the takeoff manager's event messages and the
                    // log prompt.
                    return;
                }
            }

            // Only proceed if user input is valid.
            if (this.IsValidUserInput())  
			{
                // The event-message step below runs whether validation passed or not, so it
                // reports whatever TakeoffManager.EventViewerMessageList holds at this point.
                this.CreateSummaryTables();
			}

            // After computation is complete, display event viewer log messages.
            System.Text.StringBuilder builder = new System.Text.StringBuilder();

            // Each message is written to the AutoCAD event viewer and also added as one line to
            // the text that may go to the log file.
            foreach (EventViewerData eventViewerData in TakeoffManager.EventViewerMessageList)
            {
                Utilities.WriteToAutoCADEventViewer(eventViewerData.MessageType, eventViewerData.Message);
                builder.Append(eventViewerData.Message);
                builder.AppendLine();
            }

            // The prompt appears when ErrorsFound is set or when any message exists at all. A run
            // that logged only non-error messages still shows this "Errors Found" dialog.
            if (TakeoffManager.ErrorsFound || TakeoffManager.EventViewerMessageList.Count > 0)
            {
                // The log file receives all collected message lines and is written before the user
                // is asked whether to open it.
                PELTELIN.CADD.Common.Utilities.WriteToLogFile(TakeoffManager.LogFilePath, builder.ToString(), null);
                
                DialogResult response =
                    MessageBox.Show("Errors Found While Computing Quantity Takeoff!" + '\n' + '\n' +
                    "The log file can be found at: " + TakeoffManager.LogFilePath + '\n' + '\n' +
                    "If you would like to view log file now, please select \"Yes\" below, otherwise select \"No\".",
                    "Compute Quantity Takeoff Errors", MessageBoxButtons.YesNo, MessageBoxIcon.Error);

                if (response == DialogResult.Yes)
                {
                    // Process.Start with a file path opens the log in the program associated with
                    // its file type.
                    System.Diagnostics.Process.Start(TakeoffManager.LogFilePath);
                }
            }
		}

		/// <summary>
		/// For PELTELIN Civil3D Stormwater Quantity Takeoff Project, occurs when the user clicks on the baseline alignment drop down.
		/// </summary>
		/// <param name="sender">A System.Object that contains the event data.</param>
		/// <param name="e">An System.EventArgs that contains the event data.</param>
		private void comboBoxBaselineAlignments_DropDown(object sender, EventArgs e)
		{
			try
			{
				// Reloading on every drop-down picks up alignments added to the drawing since the
				// last load. It also resets the selection to index 0, as LoadAlignmentComboBoxes
				// does.
				this.LoadAlignmentComboBoxes();
			}
			catch (Exception ex)
			{
				MessageBox.Show("Error Message: " + ex.Message,
					"comboBoxBaselineAlignments_DropDown", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

        /// <summary>
        /// Reset to using the default pay item file.
        /// </summary>
        /// <param name="sender">A object that contains the event data.</param>
        /// <param name="e">An System.EventArgs that contains the event data.</param>
        private void currentPayItemFileToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // After this, the create button no longer shows the pay item warning, because the path
            // equals DefaultAecMergeFilePath again.
            this.ResetDefaultPayItemFile();
        }

        /// <summary>
        /// Resets back to using the default pay item file.
        /// </summary>
        private void ResetDefaultPayItemFile()
        {
            // The reset happens unconditionally, and the confirmation below appears even when the
            // default file was already in use.
            this._aecMergeFilePath = TakeoffManager.DefaultAecMergeFilePath;

            MessageBox.Show("The Pay Item Data Source has been successfully set to default " + 
                "AECMERGE.xml file." + '\n' + '\n' +
                "Default Pay Item File Location:" + '\n' + '\n' + 
                TakeoffManager.DefaultAecMergeFilePath,
                "Reset Pay Item Datasource", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Allow users to select a legacy pay item file instead.
        /// </summary>
        /// <param name="sender">A object that contains the event data.</param>
        /// <param name="e">An System.EventArgs that contains the event data.</param>
        private void legacyPayItemFileToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Any path chosen here is used by the next create run, which then shows the pay item
            // warning because it differs from the default.
            this.SelectLegacyPayItemFile();
        }

        /// <summary>
        /// Allows users to select a legacy pay item file which can be used to compute quantities
        /// in lieu of the default AECMERGE.xml pay item file delivered with the Quantity manager.
        /// </summary>
        private void SelectLegacyPayItemFile()
        {
            // MessageBoxDefaultButton.Button2 makes Cancel the default, so pressing Enter does not
            // accept the warning.
            if (MessageBox.Show("Warning: Loading a legacy AECMERGE.xml file my not be compatible " +
                "with the current PELTELIN design standards, pay items, and other project delivery " +
                "requirements." + '\n' + '\n' +
                "This option is provided to allow users to run quantities on a legacy project " +
                "using a legacy pay item file (AECMERGE.xml) which has been previously saved " +
                "in another location." + '\n' + '\n' +
                "Running quantities against a legacy pay item file is a single session operation. " +
                "If AutoCAD is closed and reopened or this option is canceled, the Quantity " +
                "Manager application will revert back to the default pay item file." + '\n' + '\n' +
                "Note: Please use this option with care and at your own risk as you will not be " +
                "working with the latest standards or requirements!" + '\n' + '\n' +
                "Do you still wish to load and run quantities against a legacy pay item file?",
                "Load Legacy Pay Item File", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, 
                MessageBoxDefaultButton.Button2) == DialogResult.OK)
            {
                // The dialog starts from the current pay item path. Its FileName and ".xml" filter
                // come from the settings made in InitializeComponent.
                this.openFileDialogLegacyPayItemFile.InitialDirectory = this._aecMergeFilePath;

                if (this.openFileDialogLegacyPayItemFile.ShowDialog() == DialogResult.OK)
                {
                    // Only an accepted file replaces the path. Cancelling the warning or the file
                    // dialog leaves _aecMergeFilePath as it was, even if that is already a
                    // non-default file.
                    this._aecMergeFilePath = this.openFileDialogLegacyPayItemFile.FileName;
                }
            }
        }

		#endregion
	}
}
