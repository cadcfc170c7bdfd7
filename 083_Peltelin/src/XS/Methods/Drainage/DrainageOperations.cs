/*
 * Builds and exports drainage data for cross-section work. Pipe runs, alignments and structure
 * text are requested through App.SendMessage as XML strings, parsed, and stored as rows in
 * App.XsDataSet. Each search method replaces App.XsDataSet with a freshly built schema, reloads
 * BuildDrainage.xml from the temp folder, adds its rows and writes the whole set back, so that
 * file carries results from one step to the next. GenerateDrainageIndex prepares that file or the
 * alignment data, then StartAndWait writes a design-file list and a batch settings XML and runs
 * the external batch processor, blocking until it exits.
 * GenerateDrainageEarthworkRecordSystemPlotFile turns PipeRuns rows into fixed-width "D" text
 * lines.
 */
using System;
using System.IO;
using System.Data;
using System.Xml;
using System.Collections;
using System.Diagnostics;
using Peltelin.Helpers;

namespace Peltelin.XS.Methods.Drainage
{
	internal class DrainageOperations
	{
		/// <summary>
		/// The shared application object; every method reads settings, the data set, the temp
		/// folder and message passing through it, and the search methods replace App.XsDataSet
		/// outright.
		/// </summary>
		private Application App;

		internal DrainageOperations(Application app)
		{
			App = app;
		}

		/// <summary>
		/// Writes one "D" line per PipeRuns row, in DataView order, to filename. Each line holds
		/// the cleaned FIN, the labels and elevations of both structures, the pipe length and size,
		/// the pipe type's display order and the plot label. All of these go through
		/// App.FormatMethods with the widths passed below.
		/// </summary>
		internal void GenerateDrainageEarthworkRecordSystemPlotFile(bool append_data, string filename)
		{
			// Pipe Types
			ArrayList alPipeTypes = new ArrayList();
			// The pipe-type list only maps a PipeType text to its DisplayOrder further down. It is
			// built before the try, so a missing or non-numeric order attribute makes
			// Convert.ToInt32 throw to the caller instead of showing the error box.
			XmlNodeList nlPipeTypes = App.xmlSettings.SelectNodes( "./XSSettingsMetaData/Drainage/PipeTypes/PipeType" );
			foreach( XmlNode node in nlPipeTypes )
			{
				string sAbbr = XmlHelper.GetAttributeValue( node, "abbr" );
				string sDesc = XmlHelper.GetAttributeValue( node, "desc" );
				int iOrder = Convert.ToInt32( XmlHelper.GetAttributeValue( node, "order" ) );
				
				PipeType ptNew = new PipeType( sDesc, sAbbr, iOrder );
				alPipeTypes.Add( ptNew );
			}


			// Pipe Runs
			DataView pipeRuns = new System.Data.DataView( App.XsDataSet.Tables[ "PipeRuns" ] );

			try
			{
				FileInfo filePointer = new FileInfo( filename );
				StreamWriter sfPlot;
				// Appends only when both the file exists and append_data is true. In every other
				// case CreateText starts a new file, replacing any existing content.
				if( filePointer.Exists && append_data == true )
					sfPlot = filePointer.AppendText();
				else
					sfPlot = filePointer.CreateText();

				for( int iCnt = 0; iCnt < pipeRuns.Count; iCnt++ )
				{
					// FIN
					string sFIN = this.CleanFPIValue( pipeRuns[ iCnt ][ "FIN" ].ToString() );

					// S1
					string sS1Label = this.CleanStructureValue( pipeRuns[ iCnt ][ "S1Label" ].ToString() );
					// Top and flow line may be DBNull and then stay as empty strings. Otherwise
					// "#.00" gives two decimals with no leading zero: 12.5 becomes "12.50", 0.5
					// becomes ".50" and 0 becomes ".00".
					string sS1Top = "";
					if( pipeRuns[ iCnt ][ "S1Top" ] != System.DBNull.Value )
					{
						double sS1Top_val = Convert.ToDouble( pipeRuns[ iCnt ][ "S1Top" ].ToString() );
						sS1Top = sS1Top_val.ToString( "#.00" );
					}
					string sS1FL = "";
					if( pipeRuns[ iCnt ][ "S1FlowLine" ] != System.DBNull.Value )
					{
						double sS1FL_val = Convert.ToDouble( pipeRuns[ iCnt ][ "S1FlowLine" ].ToString() );
						sS1FL = sS1FL_val.ToString( "#.00" );
					}
					double sS1Bottom_val = Convert.ToDouble( pipeRuns[ iCnt ][ "S1Bottom" ].ToString() );
					string sS1Bottom = sS1Bottom_val.ToString( "#.00" );

					
					// S2
					string sS2Label = this.CleanStructureValue( pipeRuns[ iCnt ][ "S2Label" ].ToString() );
					string sS2Top = "";
					if( pipeRuns[ iCnt ][ "S2Top" ] != System.DBNull.Value )
					{
						double sS2Top_val = Convert.ToDouble( pipeRuns[ iCnt ][ "S2Top" ].ToString() );
						sS2Top = sS2Top_val.ToString( "#.00" );
					}
					string sS2FL = "";
					if( pipeRuns[ iCnt ][ "S2FlowLine" ] != System.DBNull.Value )
					{
						double sS2FL_val = Convert.ToDouble( pipeRuns[ iCnt ][ "S2FlowLine" ].ToString() );
						sS2FL = sS2FL_val.ToString( "#.00" );
					}
					double sS2Bottom_val = Convert.ToDouble( pipeRuns[ iCnt ][ "S2Bottom" ].ToString() );
					string sS2Bottom = sS2Bottom_val.ToString( "#.00" );


					// Pipe
					double pipeLen = Convert.ToDouble( pipeRuns[ iCnt ][ "PipeLength" ].ToString() );
					string pipeLength = pipeLen.ToString( "#.00" );
					// "#" formats the size with no decimals and no zero digit, so 18.0 gives "18"
					// and 0 gives an empty field.
					string pipeSize = Convert.ToDouble( pipeRuns[ iCnt ][ "PipeSize" ].ToString() ).ToString( "#" );
					string sPipeType = pipeRuns[ iCnt ][ "PipeType" ].ToString();

					string plotLabel = pipeRuns[ iCnt ][ "PlotLabel" ].ToString();

					// Stays "0" when no configured pipe type's DisplayValue equals the row's
					// PipeType. The loop does not break, so if several types share a DisplayValue,
					// the last one in settings order wins.
					string sPipeOrder = "0";
					for( int pipeIdx = 0; pipeIdx < alPipeTypes.Count; pipeIdx++ )
					{
						PipeType pipeType = (PipeType)alPipeTypes[pipeIdx];
						if( pipeType.DisplayValue == sPipeType )
						{
							sPipeOrder = pipeType.DisplayOrder.ToString();
							sPipeOrder = sPipeOrder.Trim();
						}
					}


					// "D"
					string sFullLine = "D ";

					// FIN
					sFullLine += App.FormatMethods.FixedLengthLeft( sFIN, " ", 11 );

					// S1
					sFullLine += App.FormatMethods.FixedLengthLeft( sS1Label, " ", 4 );
					sFullLine += " ";
					sFullLine += App.FormatMethods.FixedLengthRight( sS1Top, " ", 6 );
					sFullLine += " ";
					sFullLine += App.FormatMethods.FixedLengthRight( sS1FL, " ", 6 );
					sFullLine += App.FormatMethods.FixedLengthRight( sS1Bottom, " ", 6 );
					
					// Two spaces separate the S1 group from the S2 group; the same pair appears
					// again before the pipe size.
					sFullLine += " ";
					sFullLine += " ";

					// S2
					sFullLine += App.FormatMethods.FixedLengthLeft( sS2Label, " ", 4 );
					sFullLine += " ";
					sFullLine += App.FormatMethods.FixedLengthRight( sS2Top, " ", 6 );
					sFullLine += " ";
					sFullLine += App.FormatMethods.FixedLengthRight( sS2FL, " ", 6 );
					sFullLine += " ";
					sFullLine += App.FormatMethods.FixedLengthRight( sS2Bottom, " ", 6 );
					sFullLine += " ";
					sFullLine += App.FormatMethods.FixedLengthRight( pipeLength, " ", 6 );

					sFullLine += " ";
					sFullLine += " ";

					// Pipe
					sFullLine += App.FormatMethods.FixedLengthRight( pipeSize, " ", 4 );
					sFullLine += " ";
					// The order is written without a fixed width, so an order of two or more
					// digits shifts the plot label one column or more to the right.
					sFullLine += sPipeOrder;
					sFullLine += " ";

					// Plot Label
					sFullLine += App.FormatMethods.FixedLengthLeft( plotLabel, " ", 40 );

					// Write line to file
					sfPlot.WriteLine( sFullLine );
				}

				// The writer is flushed and closed only when every row succeeded. Rows already
				// written before an exception are not flushed here.
				sfPlot.Flush();
				sfPlot.Close();
			}
			catch
			{
				// Catches any failure while opening the file, converting a value or writing. The
				// user sees only the file name, not the cause.
				App.ShowMessageBox( "Error Generating Output File: " + filename + "." );
			}
		}

		/// <summary>
		/// For search_command "PIPERUN" it loads alignments from the configured criteria. For any
		/// other command it saves the current data set to BuildDrainage.xml. In both cases it then
		/// runs the batch processor in read-only mode with the same command, which selects the
		/// design files listed for it.
		/// </summary>
		internal void GenerateDrainageIndex( string search_command, string stormdrain_spreadsheet )
		{
			string errorMessage = "Unable to create a new Drainage index.\n\n";
			string message = "";


			try
			{
				// The temp folder must exist before BuildDrainage.xml, the file list or the batch
				// settings are written into App.TempFolderPath.
				App.InitializeTempFolder();

				if( search_command == "PIPERUN" )
				{
					// A non-empty spreadsheet path is handed to GetStormDrainSpreadsheetValues
					// before the alignments are searched.
					if( stormdrain_spreadsheet.Length > 0 )
						this.GetStormDrainSpreadsheetValues( stormdrain_spreadsheet );

					// The whole CriteriaList element is passed as XML text; FindAlignments parses
					// it again and sends one request per Criteria child.
					string alNode = App.xmlSettings.SelectSingleNode( "/XSSettingsMetaData/Drainage/Alignment/CriteriaList" ).OuterXml;
					this.FindAlignments( alNode );
				}
				else
				{
					// Write DataSetXml file to Temp folder for passing to MicroStation Batch Mode.

					// Construct the FULL filepath for the BuildDrainage.xml file
					string sFullFilePath = App.TempFolderPath + "BuildDrainage.xml";

					// Writes the in-memory data set, including rows from earlier searches, to the
					// file the batch run reads.
					App.XsDataSet.WriteXml( sFullFilePath );
				}
			}
			catch
			{
				// A failure while preparing data ends the method without a message, and the batch
				// processor is not started.
				return;
			}

			try
			{
				// Exceptions from StartAndWait, such as an undefined username or unloadable batch
				// settings, are shown with errorMessage as a prefix.
				this.StartAndWait( true, search_command );
			}
			catch( Exception ex )
			{
				message = errorMessage + ex.Message;
				App.ShowMessageBox( message );
			}
		}

		/// <summary>
		/// Run order matters: the file list and the settings XML must be on disk before the
		/// processor starts. A temporary design file is opened before the run and reopened
		/// afterwards. The method blocks on WaitForExit, so the caller waits for the whole batch.
		/// </summary>
		internal void StartAndWait( bool run_readonly, string search_command )
		{
			// Define some variables
			XmlDocument xmlBatchSettings = null;
			string sXml = "";

			string sMicroStationFullPath = "";
			string sBatchExeFullPath = "";
			string sWorkspaceLoggingAddinFullPath = "";
			string sAddinXmlFullFilepath = "";

			string sDesignFileFullPath = "";
			string sUnloadCommand = "";
			string sStartupCommand = "";
			string sProcessCommand = "";

			string sWorkspaceUsername = "";

			string sDrainageFileListFile = "";
			string sExcludeDesignFiles = "";
			string sExcludeFolders = "";
			string sTemporaryDesignFile = "";
			string sBatchSettingsFile = "";
			string sErrorMsg = "";
			string sXPath = "";
			string sParameters = "";
			string sArguments = "";


			// Get MicroStation Path from the Application Class.
			sMicroStationFullPath = App.GetMicroStationExePath();
			sBatchExeFullPath = App.GetBatchProcessorExePath();

			// Construct paths for the MicroStation addin files.
			string sBasePath = AppDomain.CurrentDomain.BaseDirectory;

			sWorkspaceLoggingAddinFullPath = sBasePath + "Peltelin.XS.ma";
			sAddinXmlFullFilepath = sBasePath + "PeltelinConfig.ma";

			// XS file that is open in the main interface
			sDesignFileFullPath = App.SendMessage( "GetDesignFileFullPath" );

			//
			// Clear / Load DGN Commands
			sUnloadCommand = "MDL UNLOAD OLECNTR;";
			// Unloads the OLECNTR module, then loads the config add-in with the currently open
			// design file path as its argument. Each path is wrapped in double quotes so spaces in
			// paths survive.
			sUnloadCommand = sUnloadCommand + "MDL LOAD \"" + sAddinXmlFullFilepath + "\" \"" + sDesignFileFullPath + "\"";

			//
			// Startup Command is used to "Build/Reset" the DrainageParameter Settings
			sStartupCommand = sUnloadCommand;
			// The startup command repeats the unload/load sequence and then loads the logging
			// add-in with ?CMBATCH-STARTUP; commands are separated by ";".
			sStartupCommand = sStartupCommand + ";MDL LOAD \"" + sWorkspaceLoggingAddinFullPath + "\" ?CMBATCH-STARTUP";


			//
			// Process Command is used to check Existing Dgn files for Drainage entities.
			sProcessCommand = "MDL LOAD \"" + sWorkspaceLoggingAddinFullPath + "\" ?CMBATCH-PROCESS";


			// Get _USTN_USERNAME value
			sWorkspaceUsername = App.SendMessage( "ExpandConfigValue:_USTN_USERNAME" );
			// An empty reply stops the run with an exception before any file is written. A reply
			// such as " user1 " is trimmed and upper-cased to "USER1".
			if( sWorkspaceUsername.Length > 0 )
				sWorkspaceUsername = sWorkspaceUsername.Trim().ToUpper();
			else
				throw new Exception( "_USTN_USERNAME not defined." );





			// Add to the ListFile...
			sDrainageFileListFile = App.TempFolderPath + "Drainage.txt";
			// The list holds the project-relative search files configured for search_command; the
			// settings XML below only stores its path.
			this.CreateDrainageFileList( sDrainageFileListFile, search_command );

			sExcludeDesignFiles = "";
			sExcludeFolders = "";


			// The embedded template is filled by XPath; each SetInnerText call targets a node the
			// template is expected to contain.
			try
			{
				// Load/Populate the BatchSettings Xml File
				xmlBatchSettings = new XmlDocument();

				// Load Settings from Embedded Resource
				sXml = AssemblyHelper.GetEmbeddedResource( "Peltelin.Resources.BatchSettings.xml" );

				// This will populate the xml using the above constructed Xml string.
				xmlBatchSettings.LoadXml( sXml );


				// Step 1)  Populate MicroStation Path
				sXPath = "/BatchSettingsDocument/MicroStation/FilePath";
				XmlHelper.SetInnerText( xmlBatchSettings, sXPath, sMicroStationFullPath );


				// Step 2)  Populate MicroStation Parameters
				sXPath = "/BatchSettingsDocument/MicroStation/Parameters";
				// Build Parameters string.
				sParameters = "";
				// With run_readonly true and user USER1 the parameters read -r"-wuUSER1";
				// otherwise they read "-wuUSER1".
				if( run_readonly == true )
					sParameters = "-r\"-wu" + sWorkspaceUsername + "\""; // -r indicates to open the "selected" file in read-only mode.
				else
					sParameters = "\"-wu" + sWorkspaceUsername + "\"";

				// Set inner-text.
				XmlHelper.SetInnerText( xmlBatchSettings, sXPath, sParameters );


				// Step 3)  Populate DesignFiles node in the BatchSettings Xml File
				// 
				// ListFile --> This is the path to the file that contains the list of Dgn files to process.
				sXPath = "/BatchSettingsDocument/DesignFiles/ListFile";
				XmlHelper.SetInnerText( xmlBatchSettings, sXPath, sDrainageFileListFile );

				// ExcludeDesignFiles --> This is the path to the design file that contains a list of the Dgn files that will NOT be processed.
				sXPath = "/BatchSettingsDocument/DesignFiles/ExcludeFiles";
				// The exclude-file and exclude-folder settings are always written as empty strings
				// here.
				XmlHelper.SetInnerText( xmlBatchSettings, sXPath, sExcludeDesignFiles );

				// ExcludeFolders --> This is the path to the design file that contains a list of the Folders that will NOT be processed.
				sXPath = "/BatchSettingsDocument/DesignFiles/ExcludeFolders";
				XmlHelper.SetInnerText( xmlBatchSettings, sXPath, sExcludeFolders );


				// Step 4)  Populate Commands node in the BatchSettings Xml File
				// 
				// StartupCommand
				sXPath = "/BatchSettingsDocument/Commands/StartupCommand";
				XmlHelper.SetInnerText( xmlBatchSettings, sXPath, sStartupCommand );
				
				// ProcessCommand
				sXPath = "/BatchSettingsDocument/Commands/ProcessCommand";
				XmlHelper.SetInnerText( xmlBatchSettings, sXPath, sProcessCommand );
				

				// Construct the full filepath to the Batch Settings Document.
				sBatchSettingsFile = App.TempFolderPath + "Peltelin_XS_BatchSettings.xml";
				// Save the BatchSettings File to a temporary location.
				xmlBatchSettings.Save( sBatchSettingsFile );
			}
			catch( Exception ex )
			{
				// Any load, fill or save failure is rethrown as a plain Exception carrying this
				// text and the original message.
				sErrorMsg = "Unable to load batch settings document.\n\n" + ex.Message;
				throw new Exception(sErrorMsg);
			}


			// Open a temporary Dgn File before starting the batch run
			sTemporaryDesignFile = App.OpenTemporaryDesignFile();


			// Build the "Arguments" string
			sArguments = "|BATCH=" + sBatchSettingsFile;


			// Call BatchProcessor Class
			Process procBatchProcessor = new Process();
			// The processor gets only "|BATCH=" followed by the saved settings path;
			// EnableRaisingEvents is off because the exit is awaited synchronously.
			procBatchProcessor.EnableRaisingEvents = false;
			procBatchProcessor.StartInfo.FileName = sBatchExeFullPath;
			procBatchProcessor.StartInfo.Arguments = sArguments;

			// Start the Process.
			procBatchProcessor.Start();
			// Wait 'till process is complete.
			procBatchProcessor.WaitForExit();


			// After the process has actually finished, restore MicroStation with the temporary DGN that was opened before starting Batch mode processing.
			App.SendMessage( "RestoreMicroStation" );
			// After the processor exits, the host is restored and focused, the temporary design
			// file opened before the run is reopened, and focus returns to the main form's window
			// handle.
			App.SendMessage( "SetMicroStationFocus" );


			// Restore the "Current" Design File
			App.SendMessage( "OpenMicroStationDesignFile:" + sTemporaryDesignFile );

			// Set Focus back on Xs app
			App.SendMessage( "SetFocus:" + App.MainForm.Handle.ToString() );
		}

		/// <summary>
		/// Recreates the list file at filepath with one line per SearchFile node whose command
		/// attribute equals search_command. Delete, create and write failures are each swallowed,
		/// so the file may end up missing or empty without any error.
		/// </summary>
		internal void CreateDrainageFileList( string filepath, string search_command )
		{
			FileInfo fileSearch = null;
			StreamWriter fileWrite = null;


			// The old list is deleted first; CreateText below would also replace it.
			try
			{
				// Delete old FileList File
				if( File.Exists( filepath ) )
					File.Delete( filepath );
			}
			catch
			{
			}


			try
			{
				// Create New FileList File
				fileSearch = new FileInfo( filepath );
				fileWrite = fileSearch.CreateText();
				
				try
				{
					// Get the current project path
					string sCurrentProjectPath = App.SendMessage("GetCurrentProjectPath");
					// Write search filenames to the Design Files List
					string sSearchXPath = "/XSSettingsMetaData/Drainage/SearchFiles/SearchFile[@command='" + search_command + "']";
					// search_command goes straight into the XPath predicate. With no matching node
					// the file is created but stays empty.
					XmlNodeList nlSearchFiles = App.xmlSettings.SelectNodes( sSearchXPath );
					foreach( XmlNode node in nlSearchFiles )
					{
						// The project path and the filename attribute are joined by plain string
						// concatenation, so no separator is added between them.
						string sFile = sCurrentProjectPath + XmlHelper.GetAttributeValue( node, "filename" );
						fileWrite.WriteLine( sFile );
					}
				}
				catch
				{
				}
			}
			catch
			{
			}


			try
			{
				// fileWrite is null only when CreateText failed; otherwise the file is flushed and
				// closed even if the settings lookup threw.
				if( fileWrite != null )
				{
					// Write any pending data an close the file.
					fileWrite.Flush();
					fileWrite.Close();
				}
			}
			catch
			{
			}


			// Release references.
			fileWrite = null;
			fileSearch = null;
		}

		/// <summary>
		/// Requests drainage pipe runs and adds one PipeRuns row per returned Line to a data set
		/// rebuilt from BuildDrainage.xml. Each line's start point is converted to a station and
		/// offset along alignment 0 and matched to a spreadsheet row. That row supplies the
		/// structure labels, length, diameter and flow lines. The data set is then saved back to
		/// the same file.
		/// </summary>
		internal void FindPipeRuns()
		{
			// Build Search Criteria
			// 
			// Start Building "Root" node
			string sMessageString = "<GetDrainageLines>";
			
			// The whole Drainage/CriteriaList element is embedded inside SearchCriteria, with
			// fixed model_id and max_gap attributes of '1'.
			string sCriteriaList = App.xmlSettings.SelectSingleNode( "/XSSettingsMetaData/Drainage/CriteriaList" ).OuterXml;

			sMessageString += "<SearchCriteria model_id='1' max_gap='1' >";
			sMessageString += sCriteriaList;
			sMessageString += "</SearchCriteria>";
			sMessageString += "<Lines/>";
			// Close "Root" node
			sMessageString += "</GetDrainageLines>";


			// Send searchCriteria....
			string sReturnValue = App.SendMessage( "DrainageCMD:FindDrainagePipeRuns:" + sMessageString );

			// LoadXml throws if the reply is not well-formed XML, and nothing in this method
			// catches it.
			XmlDocument xmlSearchResults = new XmlDocument();
			xmlSearchResults.LoadXml( sReturnValue );
			

			string sFullFilepath = App.TempFolderPath + "BuildDrainage.xml";

			// New Data Set
			App.XsDataSet = new DataSet( "XSData" );
			// A new data set with every table and relation is built before ReadXml, so rows saved
			// by earlier steps load into the full schema instead of an empty DataSet.
			XsDataSetMethods xmlInterface = new XsDataSetMethods( App );
			xmlInterface.BuildXSCellsTable();
			xmlInterface.BuildPipeRunsTable();
			xmlInterface.BuildDrainageStructuresTable();
			xmlInterface.BuildReferenceElementsTable();
			xmlInterface.BuildDrainageStormDrainSpreadsheetTable();
			xmlInterface.BuildAlignmentsTable();
			xmlInterface.BuildAlignmentPointsTable();
			xmlInterface.DefineAlignmentPointsRelation();
			xmlInterface.DefineReferenceElementsRelation();

			// Check for saved XML data...
			if( File.Exists(sFullFilepath) == true )
				App.XsDataSet.ReadXml( sFullFilepath );


			// Storm Drain Spreadsheet
			string st_des = App.SendMessage( "ExpandConfigValue:PELTELIN_FIN" );
			st_des = st_des.Trim();
			// The spreadsheet view holds whatever DrainageStormDrainSpreadsheet rows were loaded
			// from the saved file.
			DataView sDrain = new System.Data.DataView( App.XsDataSet.Tables[ "DrainageStormDrainSpreadsheet" ] );
			
			// Alignment
			DataView alignPoints = new System.Data.DataView( App.XsDataSet.Tables[ "AlignmentPoints" ] );
			// Only points of alignment ID 0 are used, from highest PointSeq to lowest. With
			// PointSeq 1, 2 and 3, seq 3 goes first.
			alignPoints.RowFilter = "Alignment_ID = '0'";
			alignPoints.Sort = "PointSeq DESC";

			string sAlignmentDef = "<AlignmentDef>";
			for( int iCnt = 0; iCnt < alignPoints.Count; iCnt++ )
			{
				string sX = alignPoints[ iCnt ][ "Internal_x" ].ToString();
				string sY = alignPoints[ iCnt ][ "Internal_y" ].ToString();
				string sZ = alignPoints[ iCnt ][ "Internal_z" ].ToString();

				// The order attribute is the position in the sorted view, starting at 0, not the
				// stored PointSeq; in the example above seq 3 gets order 0 and seq 1 gets order 2.
				sAlignmentDef = sAlignmentDef + "<Point order='" + iCnt.ToString();
				sAlignmentDef = sAlignmentDef + "' x='" + sX;
				sAlignmentDef = sAlignmentDef + "' y='" + sY;
				sAlignmentDef = sAlignmentDef + "' z='" + sZ;
				sAlignmentDef += "' />";
			}
			sAlignmentDef += "</AlignmentDef>";

			
			DataView pipeRuns = new System.Data.DataView( App.XsDataSet.Tables[ "PipeRuns" ] );

			XmlNodeList nlLines = xmlSearchResults.SelectNodes( "/GetDrainageLines/Lines/Line" );
			foreach( XmlNode xnLine in nlLines )
			{
				// General Properties
				string run_label = XmlHelper.GetAttributeValue( xnLine, "run_label" );
				string rel_path = XmlHelper.GetAttributeValue( xnLine, "relative_path" );
				string model_name = XmlHelper.GetAttributeValue( xnLine, "model_name" );


				// Pipe Properties
				// Master Coordinates (3D)
				double dblPipeMasterStart_x = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Master/LineStringData/Point[@order='0']", "x" ) );
				double dblPipeMasterStart_y = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Master/LineStringData/Point[@order='0']", "y" ) );
				double dblPipeMasterStart_z = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Master/LineStringData/Point[@order='0']", "z" ) );
				double dblPipeMasterEnd_x = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Master/LineStringData/Point[@order='1']", "x" ) );
				double dblPipeMasterEnd_y = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Master/LineStringData/Point[@order='1']", "y" ) );
				double dblPipeMasterEnd_z = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Master/LineStringData/Point[@order='1']", "z" ) );

				// Internal Coordinates (3D)
				long lngPipeInternalStart_x = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Internal/LineStringData/Point[@order='0']", "x" ) );
				// Internal coordinates are parsed as 64-bit integers through FormatMethods, while
				// master coordinates above are parsed as doubles.
				long lngPipeInternalStart_y = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Internal/LineStringData/Point[@order='0']", "y" ) );
				long lngPipeInternalStart_z = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Internal/LineStringData/Point[@order='0']", "z" ) );
				long lngPipeInternalEnd_x = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Internal/LineStringData/Point[@order='1']", "x" ) );
				long lngPipeInternalEnd_y = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Internal/LineStringData/Point[@order='1']", "y" ) );
				long lngPipeInternalEnd_z = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Internal/LineStringData/Point[@order='1']", "z" ) );


				// Structure 1
				// Text
				string structure1_Text = XmlHelper.GetAttributeValue( xnLine, "./Structure1", "text" );

				// Master Coordinates (3D)
				double dblS1MasterRangeLow_x = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Master/LineStringData/Point[@order='0']", "x" ) );
				double dblS1MasterRangeLow_y = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Master/LineStringData/Point[@order='0']", "y" ) );
				double dblS1MasterRangeLow_z = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Master/LineStringData/Point[@order='0']", "z" ) );
				double dblS1MasterRangeHigh_x = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Master/LineStringData/Point[@order='1']", "x" ) );
				double dblS1MasterRangeHigh_y = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Master/LineStringData/Point[@order='1']", "y" ) );
				double dblS1MasterRangeHigh_z = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Master/LineStringData/Point[@order='1']", "z" ) );

				// Internal Coordinates (3D)
				long lngS1InternalRangeLow_x = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Internal/LineStringData/Point[@order='0']", "x" ) );
				long lngS1InternalRangeLow_y = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Internal/LineStringData/Point[@order='0']", "y" ) );
				long lngS1InternalRangeLow_z = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Internal/LineStringData/Point[@order='0']", "z" ) );
				long lngS1InternalRangeHigh_x = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Internal/LineStringData/Point[@order='1']", "x" ) );
				long lngS1InternalRangeHigh_y = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Internal/LineStringData/Point[@order='1']", "y" ) );
				long lngS1InternalRangeHigh_z = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure1/Internal/LineStringData/Point[@order='1']", "z" ) );


				// Structure 2
				// Text
				string structure2_Text = XmlHelper.GetAttributeValue( xnLine, "./Structure2", "text" );

				// Master Coordinates (3D)
				double dblS2MasterRangeLow_x = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Master/LineStringData/Point[@order='0']", "x" ) );
				double dblS2MasterRangeLow_y = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Master/LineStringData/Point[@order='0']", "y" ) );
				double dblS2MasterRangeLow_z = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Master/LineStringData/Point[@order='0']", "z" ) );
				double dblS2MasterRangeHigh_x = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Master/LineStringData/Point[@order='1']", "x" ) );
				double dblS2MasterRangeHigh_y = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Master/LineStringData/Point[@order='1']", "y" ) );
				double dblS2MasterRangeHigh_z = Convert.ToDouble( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Master/LineStringData/Point[@order='1']", "z" ) );

				// Internal Coordinates (3D)
				long lngS2InternalRangeLow_x = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Internal/LineStringData/Point[@order='0']", "x" ) );
				long lngS2InternalRangeLow_y = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Internal/LineStringData/Point[@order='0']", "y" ) );
				long lngS2InternalRangeLow_z = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Internal/LineStringData/Point[@order='0']", "z" ) );
				long lngS2InternalRangeHigh_x = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Internal/LineStringData/Point[@order='1']", "x" ) );
				long lngS2InternalRangeHigh_y = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Internal/LineStringData/Point[@order='1']", "y" ) );
				long lngS2InternalRangeHigh_z = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xnLine, "./Structure2/Internal/LineStringData/Point[@order='1']", "z" ) );





				// Calculate a station and offset for the "Pipe"...
				string sFIN = "<StationOffset station='' offset='' side='' >";
				// The station request carries the whole alignment definition plus the pipe's
				// internal start point. The empty station, offset and side attributes are filled
				// in by the reply.
				sFIN += sAlignmentDef;
				sFIN = sFIN + "<Location x='" + lngPipeInternalStart_x.ToString();
				sFIN = sFIN + "' y='" + lngPipeInternalStart_y.ToString();
				sFIN = sFIN + "' z='" + lngPipeInternalStart_z.ToString();
				sFIN += "' />";
				sFIN += "</StationOffset>";

				// sFIN is reused to hold the reply, which must again be a StationOffset element.
				sFIN = App.SendMessage( "DrainageCMD:CalculateStationOffset:" + sFIN );

				// Load the temporary Returned value
				XmlDocument xmlStationOffset = new XmlDocument();
				xmlStationOffset.LoadXml( sFIN );

				double dlbStation = Convert.ToDouble( XmlHelper.GetAttributeValue( xmlStationOffset, "/StationOffset", "station" ) );
				double dblOffset = Convert.ToDouble( XmlHelper.GetAttributeValue( xmlStationOffset, "/StationOffset", "offset" ) );
				string sSide = XmlHelper.GetAttributeValue( xmlStationOffset, "/StationOffset", "side" );



				// Define some variables...
				double dblDiameter = -1;
				double dblLength = -1;
				double dblFlowLine1 = 0;
				double dblFlowLine2 = 0;

				// Step 1
				// Find the spreadsheet row that these 2 structures belong to.
				for( int iCnt = 0; iCnt < sDrain.Count; iCnt++ )
				{
					// Each spreadsheet row's station text is converted to a number through
					// FormatMethods before comparing; a non-numeric Offset throws out of the
					// method.
					double dblStationVal = App.FormatMethods.ConvertStationTextToValue( sDrain[ iCnt ][ "Station" ].ToString() );
					double dblOffsetVal = Convert.ToDouble( sDrain[ iCnt ][ "Offset" ].ToString() );
					string sSideVal = sDrain[ iCnt ][ "Side" ].ToString();


					double dblStationCompareVal = Math.Abs( dlbStation - dblStationVal );
					double dblOffsetCompareVal = Math.Abs( dblOffset - dblOffsetVal );

					// A row matches when station and offset both lie within 4 and the side matches
					// case-insensitively. For example, station 1003 and offset 12 match a row at
					// 1000 and 15, because both differences are 3.
					if( dblStationCompareVal <= 4 && dblOffsetCompareVal <= 4 && sSide.ToUpper() == sSideVal.ToUpper() )
					{
						// Populate some fields...
						structure1_Text = sDrain[ iCnt ][ "Structure1" ].ToString();
						structure2_Text = sDrain[ iCnt ][ "Structure2" ].ToString();

						// Each value is parsed on its own, so a blank or invalid cell leaves only
						// that value at its default. The labels taken from the row still replace
						// the ones found in the drawing.
						try
						{
							dblLength = Convert.ToDouble( sDrain[ iCnt ][ "Length" ].ToString() );
						}
						catch
						{}

						try
						{
							dblDiameter = Convert.ToDouble( sDrain[ iCnt ][ "Diameter" ].ToString() );
						}
						catch
						{}

						try
						{
							dblFlowLine1 = Convert.ToDouble( sDrain[ iCnt ][ "FlowLine1" ].ToString() );
						}
						catch
						{}

						// The first matching row ends the search, whether or not FlowLine2 parses.
						try
						{
							dblFlowLine2 = Convert.ToDouble( sDrain[ iCnt ][ "FlowLine2" ].ToString() );
							// Found a match... exit the for loop.
							break;
						}
						catch
						{
							// Found a match... exit the for loop.
							break;
						}
					}
				}

				// Missing labels become "??", so a run with no text on either end is labelled "??
				// to ??".
				if( structure1_Text.Length == 0 )
					structure1_Text = "??";

				if( structure2_Text.Length == 0 )
					structure2_Text = "??";

				// The run label from the search reply is always replaced, for example "CB1 to
				// CB2".
				run_label = structure1_Text + " to " + structure2_Text;
				

				// AddNew gives a pending row that joins the PipeRuns table when EndEdit is called
				// below.
				DataRowView newRow = pipeRuns.AddNew();

				// Add Values
				// General
				newRow["RunLabel"] = run_label;
				// Every run added in this call gets the same FIN, the trimmed PELTELIN_FIN config
				// value.
				newRow["FIN"] = st_des;
				newRow["RelativeFilepath"] = rel_path;
				newRow["ModelName"] = model_name;

				if( dblDiameter > 0 )
					newRow["PipeSize"] = dblDiameter;

				if( dblLength > 0 )
					newRow["PipeLength"] = dblLength;

				// Pipe
				newRow["PipeMasterStart_x"] = dblPipeMasterStart_x;
				newRow["PipeMasterStart_y"] = dblPipeMasterStart_y;
				newRow["PipeMasterStart_z"] = dblPipeMasterStart_z;
				newRow["PipeMasterEnd_x"] = dblPipeMasterEnd_x;
				newRow["PipeMasterEnd_y"] = dblPipeMasterEnd_y;
				newRow["PipeMasterEnd_z"] = dblPipeMasterEnd_z;
				newRow["PipeInternalStart_x"] = lngPipeInternalStart_x;
				newRow["PipeInternalStart_y"] = lngPipeInternalStart_y;
				newRow["PipeInternalStart_z"] = lngPipeInternalStart_z;
				newRow["PipeInternalEnd_x"] = lngPipeInternalEnd_x;
				newRow["PipeInternalEnd_y"] = lngPipeInternalEnd_y;
				newRow["PipeInternalEnd_z"] = lngPipeInternalEnd_z;

				// S1 - Structure 1
				newRow["S1Label"] = structure1_Text;
				// Flow lines are stored even when unmatched, so 0 here can mean "no spreadsheet
				// value".
				newRow["S1FlowLine"] = dblFlowLine1;
				newRow["S1MasterRangeLow_x"] = dblS1MasterRangeLow_x;
				newRow["S1MasterRangeLow_y"] = dblS1MasterRangeLow_y;
				newRow["S1MasterRangeLow_z"] = dblS1MasterRangeLow_z;
				newRow["S1MasterRangeHigh_x"] = dblS1MasterRangeHigh_x;
				newRow["S1MasterRangeHigh_y"] = dblS1MasterRangeHigh_y;
				newRow["S1MasterRangeHigh_z"] = dblS1MasterRangeHigh_z;
				newRow["S1InternalRangeLow_x"] = lngS1InternalRangeLow_x;
				newRow["S1InternalRangeLow_y"] = lngS1InternalRangeLow_y;
				newRow["S1InternalRangeLow_z"] = lngS1InternalRangeLow_z;
				newRow["S1InternalRangeHigh_x"] = lngS1InternalRangeHigh_x;
				newRow["S1InternalRangeHigh_y"] = lngS1InternalRangeHigh_y;
				newRow["S1InternalRangeHigh_z"] = lngS1InternalRangeHigh_z;

				// S2 - Structure 2
				newRow["S2Label"] = structure2_Text;
				newRow["S2FlowLine"] = dblFlowLine2;
				newRow["S2MasterRangeLow_x"] = dblS2MasterRangeLow_x;
				newRow["S2MasterRangeLow_y"] = dblS2MasterRangeLow_y;
				newRow["S2MasterRangeLow_z"] = dblS2MasterRangeLow_z;
				newRow["S2MasterRangeHigh_x"] = dblS2MasterRangeHigh_x;
				newRow["S2MasterRangeHigh_y"] = dblS2MasterRangeHigh_y;
				newRow["S2MasterRangeHigh_z"] = dblS2MasterRangeHigh_z;
				newRow["S2InternalRangeLow_x"] = lngS2InternalRangeLow_x;
				newRow["S2InternalRangeLow_y"] = lngS2InternalRangeLow_y;
				newRow["S2InternalRangeLow_z"] = lngS2InternalRangeLow_z;
				newRow["S2InternalRangeHigh_x"] = lngS2InternalRangeHigh_x;
				newRow["S2InternalRangeHigh_y"] = lngS2InternalRangeHigh_y;
				newRow["S2InternalRangeHigh_z"] = lngS2InternalRangeHigh_z;


				// EndEdit commits the new row; without it the row would stay pending in the view.
				newRow.EndEdit();
			}



			// Save out Results from this Search
			App.XsDataSet.WriteXml( sFullFilepath );
		}

		/// <summary>
		/// Parses criteria_xml as a CriteriaList and sends one surface-line request per Criteria
		/// child, all using the root's max_gap. Every returned Line becomes a new Alignments row
		/// plus one AlignmentPoints row per point. The points are numbered from 1 so that x
		/// increases from the first to the last point. The data set is reset, reloaded from
		/// BuildDrainage.xml and saved again, like the other search methods.
		/// </summary>
		internal void FindAlignments( string criteria_xml )
		{
			XmlDocument critDoc = new XmlDocument();
			critDoc.LoadXml( criteria_xml );

			// Build Alignments
			string sFullFilepath = App.TempFolderPath + "BuildDrainage.xml";


			// BuildDrainage placeholder definition
			App.XsDataSet = new DataSet( "XSData" );
			XsDataSetMethods xmlInterface = new XsDataSetMethods( App );
			
			xmlInterface.BuildXSCellsTable();
			xmlInterface.BuildPipeRunsTable();
			xmlInterface.BuildDrainageStructuresTable();
			xmlInterface.BuildReferenceElementsTable();
			xmlInterface.BuildDrainageStormDrainSpreadsheetTable();
			xmlInterface.BuildAlignmentsTable();
			xmlInterface.BuildAlignmentPointsTable();
			xmlInterface.DefineAlignmentPointsRelation();
			xmlInterface.DefineReferenceElementsRelation();

			// Check for saved XML data...
			if( File.Exists(sFullFilepath) == true )
				App.XsDataSet.ReadXml( sFullFilepath );



			// Build criteria based on the temporary XML file


			string max_gap = XmlHelper.GetAttributeValue( critDoc, "/CriteriaList", "max_gap" );

			// Each Criteria element is sent on its own, with an empty model_id, so one criterion
			// can return several lines.
			XmlNodeList critList = critDoc.SelectNodes( "/CriteriaList/Criteria" );
			foreach( XmlNode xmlCriteria in critList )
			{
				string crit_name = XmlHelper.GetAttributeValue( xmlCriteria, "name" );


				// Build Search Criteria
				// 
				// Start Building "Root" node
				string sMessageString = "<GetSurfaceLines>";

				// max_gap is copied into the attribute as read from the root; an absent attribute
				// gives whatever GetAttributeValue returns.
				sMessageString += "<SearchCriteria model_id='' max_gap='" + max_gap + "' >";
				sMessageString += xmlCriteria.OuterXml;
				sMessageString += "</SearchCriteria>";
				sMessageString += "<Lines/>";
				// Close "Root" node
				sMessageString += "</GetSurfaceLines>";


				// Send searchCriteria....
				string sReturnValue = App.SendMessage( "BuildSurfaceLine:" + sMessageString );

				XmlDocument xmlSearchResults = new XmlDocument();
				xmlSearchResults.LoadXml( sReturnValue );



				XmlNodeList nlLines = xmlSearchResults.SelectNodes( "/GetSurfaceLines/Lines/Line" );
				foreach( XmlNode xnLine in nlLines )
				{
					// Add an Alignment row
					//
					DataView tblAlignments = new System.Data.DataView( App.XsDataSet.Tables[ "Alignments" ] );
					// ID is never set here but is read back from the new row, so the Alignments
					// schema must fill it on AddNew; an empty ID would make Convert.ToInt32 throw.
					DataRowView drAlignment = tblAlignments.AddNew();

					// Align_ID
					int iAlignID = Convert.ToInt32( drAlignment["ID"].ToString() );
					drAlignment.EndEdit();



					DataView tblPoints = new System.Data.DataView( App.XsDataSet.Tables[ "AlignmentPoints" ] );
					
					// Master Coordinates (3D)
					XmlNodeList nlXYZpoints = xnLine.SelectNodes( "LineStringData/Point" );
					int iOrder = 0;

					// Detect DESCENDING order
					bool bInvertOrder = false;
					// Only the first and last x are compared. A line with one point, or with equal
					// end x values, keeps its given order.
					if( nlXYZpoints.Count > 1 )
					{
						double dblX1 = Convert.ToDouble( XmlHelper.GetAttributeValue( nlXYZpoints.Item(0), "x" ) );
						double dblX2 = Convert.ToDouble( XmlHelper.GetAttributeValue( nlXYZpoints.Item(nlXYZpoints.Count-1), "x" ) );

						// ORDER is Descending
						if( dblX1 > dblX2 )
							bInvertOrder = true;
					}


					foreach( XmlNode xnXYZpoint in nlXYZpoints )
					{
						// MASTER Coordinate System
						double dblMasterX = Convert.ToDouble( XmlHelper.GetAttributeValue( xnXYZpoint, "x" ) );
						double dblMasterY = Convert.ToDouble( XmlHelper.GetAttributeValue( xnXYZpoint, "y" ) );
						double dblMasterZ = Convert.ToDouble( XmlHelper.GetAttributeValue( xnXYZpoint, "z" ) );

						iOrder++;

						int iUsedOrder;
						// When inverted, three points get PointSeq 3, 2, 1 in reply order, so
						// sorting by PointSeq ascending always runs from lower to higher end x.
						if( bInvertOrder == true )
							iUsedOrder = nlXYZpoints.Count - iOrder + 1;
						else
							iUsedOrder = iOrder;


						DataRowView point = tblPoints.AddNew();
						// The reply's point coordinates are stored in the Internal_x/y/z columns
						// as doubles, and each point is tied to its alignment by Alignment_ID.
						point["Alignment_ID"] = iAlignID;
						point["PointSeq"] = iUsedOrder;
						point["Internal_x"] = dblMasterX;
						point["Internal_y"] = dblMasterY;
						point["Internal_z"] = dblMasterZ;
						point.EndEdit();
					}
				}
			}


			// The alignments are saved along with everything reloaded from the file, so
			// FindPipeRuns can read alignment 0 later.
			App.XsDataSet.WriteXml( sFullFilepath );
		}

		/// <summary>
		/// Sends every pipe run's S1 and S2 label as search text, with the TEXT criteria from
		/// settings. Each returned structure becomes a DrainageStructures row tagged with
		/// drawing_type. Its XSCELLID comes from the last cross-section cell whose first reference
		/// element overlaps the structure in x and lies within the elevation buffers in y. XSCELLID
		/// is -1 when no cell qualifies.
		/// </summary>
		internal void FindStructureText( string drawing_type )
		{
			// Build Search Criteria
			// 
			// Start Building "Root" node
			string sMessageString = "<GetStructureText>";

			// Start Criteria list
			string sCriteriaList = App.xmlSettings.SelectSingleNode( "/XSSettingsMetaData/Drainage/CriteriaList/Criteria[@element_type='TEXT']" ).OuterXml;

			// Start the Search Text List.
			string sSearchTexts = "<SearchTextList>";


			// The data set is rebuilt and reloaded from this file before use and written back at
			// the end, so PipeRuns rows from an earlier FindPipeRuns call supply the labels below.
			string sFullFilepath = App.TempFolderPath + "BuildDrainage.xml";


			// BuildDrainage placeholder definition
			App.XsDataSet = new DataSet( "XSData" );
			XsDataSetMethods xmlInterface = new XsDataSetMethods( App );

			xmlInterface.BuildXSCellsTable();
			xmlInterface.BuildPipeRunsTable();
			xmlInterface.BuildDrainageStructuresTable();
			xmlInterface.BuildReferenceElementsTable();
			xmlInterface.BuildDrainageStormDrainSpreadsheetTable();
			xmlInterface.BuildAlignmentsTable();
			xmlInterface.BuildAlignmentPointsTable();
			xmlInterface.DefineAlignmentPointsRelation();
			xmlInterface.DefineReferenceElementsRelation();

			// Check for saved XML data...
			if( File.Exists(sFullFilepath) == true )
				App.XsDataSet.ReadXml( sFullFilepath );


			// Load XSCELL FILES
			XSCellMethods cellFiles = new XSCellMethods( App );
			// Cells are loaded into the XSCells table with the current ratio before the cell
			// lookup below filters that table.
			cellFiles.LoadXSCellsFromDGN( App.XsRatioValue );

			
			// Drive our routine off of this table
			DataView XsCellList = new System.Data.DataView( App.XsDataSet.Tables[ "XSCells" ] );
			// Reference Elements
			DataView tblReferenceElements = new System.Data.DataView( App.XsDataSet.Tables[ "ReferenceElements" ] );
			

			DataView pipeRuns = new System.Data.DataView( App.XsDataSet.Tables[ "PipeRuns" ] );
			// Two SearchText entries are added per run, so a label shared by several runs is sent
			// more than once. Labels are inserted without escaping.
			for( int iCnt = 0; iCnt < pipeRuns.Count; iCnt++ )
			{
				// Build the SearchText string for the request.
				string firstText = "<SearchText value='";
				firstText += pipeRuns[ iCnt ][ "S1Label" ].ToString();
				firstText += "' />";
				sSearchTexts += firstText;

				// Build the SearchText string for the request.
				string secondText = "<SearchText value='";
				secondText += pipeRuns[ iCnt ][ "S2Label" ].ToString();
				secondText += "' />";
				sSearchTexts += secondText;
			}

			// Finish Criteria list
			sSearchTexts += "</SearchTextList>";



			// Search Criteria is checked to make sure all "Required" information is passed in...
			sMessageString += "<SearchCriteria model_id='1' max_gap='1' >";
			// The selected TEXT Criteria element is wrapped in a new CriteriaList, followed by the
			// search text list.
			sMessageString += "<CriteriaList>";
			sMessageString += sCriteriaList;
			sMessageString += "</CriteriaList>";
			sMessageString += sSearchTexts;
			sMessageString += "</SearchCriteria>";
			// Insert a NODE that will hold the incoming structures
			sMessageString += "<Structures/>";
			// Close "Root" node
			sMessageString += "</GetStructureText>";


			// Send searchCriteria....
			string sReturnValue = App.SendMessage( "DrainageCMD:FindDrainageStructure:" + sMessageString );


			XmlDocument xmlSearchResults = new XmlDocument();
			xmlSearchResults.LoadXml( sReturnValue );
			

			DataView tblSurfaceLines = new System.Data.DataView( App.XsDataSet.Tables[ "DrainageStructures" ] );



			// Each Structure element gives one row; its range comes from the two points with order
			// 0 and 1 under Master and Internal.
			XmlNodeList strcList = xmlSearchResults.SelectNodes( "/GetStructureText/Structures/Structure" );
			foreach( XmlNode xmlStruc in strcList )
			{
				// General Properties
				string text_value = XmlHelper.GetAttributeValue( xmlStruc, "text" );
				string rel_path = XmlHelper.GetAttributeValue( xmlStruc, "relative_path" );
				string model_name = XmlHelper.GetAttributeValue( xmlStruc, "model_name" );


				// Master Coordinates (3D)
				double dblMasterRangeLow_x = Convert.ToDouble( XmlHelper.GetAttributeValue( xmlStruc, "./Master/LineStringData/Point[@order='0']", "x" ) );
				double dblMasterRangeLow_y = Convert.ToDouble( XmlHelper.GetAttributeValue( xmlStruc, "./Master/LineStringData/Point[@order='0']", "y" ) );
				double dblMasterRangeLow_z = Convert.ToDouble( XmlHelper.GetAttributeValue( xmlStruc, "./Master/LineStringData/Point[@order='0']", "z" ) );
				double dblMasterRangeHigh_x = Convert.ToDouble( XmlHelper.GetAttributeValue( xmlStruc, "./Master/LineStringData/Point[@order='1']", "x" ) );
				double dblMasterRangeHigh_y = Convert.ToDouble( XmlHelper.GetAttributeValue( xmlStruc, "./Master/LineStringData/Point[@order='1']", "y" ) );
				double dblMasterRangeHigh_z = Convert.ToDouble( XmlHelper.GetAttributeValue( xmlStruc, "./Master/LineStringData/Point[@order='1']", "z" ) );
				
				// Internal Coordinates (3D)
				long lngInternalRangeLow_x = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xmlStruc, "./Internal/LineStringData/Point[@order='0']", "x" ) );
				long lngInternalRangeLow_y = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xmlStruc, "./Internal/LineStringData/Point[@order='0']", "y" ) );
				long lngInternalRangeLow_z = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xmlStruc, "./Internal/LineStringData/Point[@order='0']", "z" ) );
				long lngInternalRangeHigh_x = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xmlStruc, "./Internal/LineStringData/Point[@order='1']", "x" ) );
				long lngInternalRangeHigh_y = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xmlStruc, "./Internal/LineStringData/Point[@order='1']", "y" ) );
				long lngInternalRangeHigh_z = App.FormatMethods.StringToInt64( XmlHelper.GetAttributeValue( xmlStruc, "./Internal/LineStringData/Point[@order='1']", "z" ) );


				// Find XSCell ID value...
				int iXsCellID = -1;

				// Single quotes are doubled for DataView filter syntax, so a path a'b is matched
				// as 'a''b'.
				string sXsCellDefFilter = "RelativeFilepath = '" + rel_path.Replace( "'", "''" ) + "'";
				sXsCellDefFilter = sXsCellDefFilter + "AND ModelName = '" + model_name.Replace( "'", "''" ) + "'";
				XsCellList.RowFilter = sXsCellDefFilter;

				if( XsCellList.Count > 0 )
				{
					// The loop does not stop at a match, so when several cells qualify the one
					// latest in the view wins.
					for( int iCnt = 0; iCnt < XsCellList.Count; iCnt++ )
					{
						int iID = Convert.ToInt32( XsCellList[ iCnt ][ "ID" ].ToString() );

						// APPLY a Filter
						string sRefelDefFilter = "XSCell_ID = '" + iID.ToString() + "'";
						tblReferenceElements.RowFilter = sRefelDefFilter;

						// Only the first reference element of a cell is tested. With
						// ElevationStart_y 100, a 5 buffer below and a 10 buffer above, the
						// structure qualifies when its high y is at least 95 and its low y is at
						// most 110, and its x range also overlaps the element's start-to-end x.
						if( tblReferenceElements.Count > 0 )
						{
							// Check to see if defined is within the CELL region...
							if( dblMasterRangeHigh_x >= Convert.ToDouble( tblReferenceElements[0]["ElevationStart_x"].ToString() ) && 
								dblMasterRangeLow_x <= Convert.ToDouble( tblReferenceElements[0]["ElevationEnd_x"].ToString() ) && 
								dblMasterRangeHigh_y >= Convert.ToDouble( tblReferenceElements[0]["ElevationStart_y"].ToString() ) - App.XsBufferBelowElev &&
								dblMasterRangeLow_y <= Convert.ToDouble( tblReferenceElements[0]["ElevationStart_y"].ToString() ) + App.XsBufferAboveElev )
							{
								iXsCellID = iID;
							}
						}
					}
				}

				// Add the Structure Information to the DataSet
				DataView tblStructures = new System.Data.DataView( App.XsDataSet.Tables[ "DrainageStructures" ] );
				// A row is added for every returned structure, with XSCELLID -1 when no cell was
				// matched.
				DataRowView tblRow = tblStructures.AddNew();
				tblRow["TextValue"] = text_value;
				tblRow["DrawingType"] = drawing_type;
				tblRow["RelativeFilepath"] = rel_path;
				tblRow["ModelName"] = model_name;
				tblRow["XSCELLID"] = iXsCellID;
				tblRow["MasterRangeLow_x"] = dblMasterRangeLow_x;
				tblRow["MasterRangeLow_y"] = dblMasterRangeLow_y;
				tblRow["MasterRangeLow_z"] = dblMasterRangeLow_z;
				tblRow["MasterRangeHigh_x"] = dblMasterRangeHigh_x;
				tblRow["MasterRangeHigh_y"] = dblMasterRangeHigh_y;
				tblRow["MasterRangeHigh_z"] = dblMasterRangeHigh_z;
				tblRow["InternalRangeLow_x"] = lngInternalRangeLow_x;
				tblRow["InternalRangeLow_y"] = lngInternalRangeLow_y;
				tblRow["InternalRangeLow_z"] = lngInternalRangeLow_z;
				tblRow["InternalRangeHigh_x"] = lngInternalRangeHigh_x;
				tblRow["InternalRangeHigh_y"] = lngInternalRangeHigh_y;
				tblRow["InternalRangeHigh_z"] = lngInternalRangeHigh_z;
				tblRow.EndEdit();
			}


			// The structure rows are saved together with all reloaded tables into the shared file.
			App.XsDataSet.WriteXml( sFullFilepath );
		}

		internal void GetStormDrainSpreadsheetValues( string filename )
		{
		}





		// Private Methods
		private string CleanFPIValue( string inVal )
		{
			string sTemp = "";
			string sFinalVal = "";

			// Removes every hyphen and keeps all other characters, so "12-345-6" becomes "123456";
			// an empty input returns "".
			for( int iCnt = 0; iCnt < inVal.Length; iCnt++ )
			{
				sTemp = inVal.Substring( iCnt, 1 );
				if( sTemp != "-" )
					sFinalVal = sFinalVal + sTemp;
			}

			return sFinalVal;
		}

		/// <summary>
		/// Keeps only the text after the first hyphen, so "CB-12" becomes "12" and "A-" becomes "".
		/// Inputs of one character or fewer, and inputs with no hyphen, come back unchanged.
		/// </summary>
		private string CleanStructureValue( string inVal )
		{
			int iInd;
			string sFinalVal = "";

			if( inVal.Length > 1 )
			{
				iInd = inVal.IndexOf( "-" );

				if( iInd >= 0 && inVal.Length >= iInd + 1 )
					sFinalVal = inVal.Substring( iInd + 1 );
				else
					sFinalVal = inVal;
			}
			else
				sFinalVal = inVal;

			return sFinalVal;
		}
	}
}
