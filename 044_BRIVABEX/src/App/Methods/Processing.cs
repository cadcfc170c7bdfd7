/*
 * Runs a MicroStation batch as a chain of message callbacks. StartBatch reads settings, opens the
 * progress dialog, creates and opens a temporary design file, builds the file list through
 * FilesToProcess, writes it to a list file and sends the startup keyin. Each Messenger_BatchNext
 * call moves FileIndex on by one, records the previous file in the process document and opens the
 * next file with the process keyin. Once the list is exhausted, the finish keyin or an exit keyin
 * follows. Messenger_BatchExit saves the process document, writes an HTML summary from embedded
 * templates and unloads MicroStation.
 */
using System;
using System.IO;
using System.Xml;
using System.Diagnostics;
using System.Collections;
using System.Windows.Forms;
using Bentley.Interop.MicroStationDGN;

namespace BRIVABEX.App.Methods
{
	internal class Processing
	{
		internal Application App;
		internal string ParameterString="";

		internal string StartupCommand="";
		internal string ProcessCommand="";
		internal string FinishCommand="";

		/// <summary>
		/// Index into FilesToProcess.Files of the current file. It is -1 before the first
		/// Messenger_BatchNext, which raises it to 0.
		/// </summary>
		internal int FileIndex=-1;

		internal bool ShowSummaryReport;
		internal bool RestartedMicroStation;


		internal int FailCount=0;

		internal Processing(Application app)
		{
			this.App = app;
		}

		/// <summary>
		/// If creating or opening the temporary design file fails, the run ends through EndBatch
		/// before any file is listed.
		/// </summary>
		internal void StartBatch()
		{
			App.SettingsDocument.ValidateData();
			App.ProcessDocument.LoadDocument();
			ShowSummaryReport = App.SettingsDocument.GetShowSummaryReport();
			FileIndex = -1;
			// A list left from an earlier run is cleared, so the Count check further down calls
			// LoadFiles to rebuild it.
			if (App.FilesToProcess.Files != null)
				App.FilesToProcess.Files.Clear();

			App.ProcessingDialog = new BRIVABEX.Dialogs.BatchProcessingDialogThreadWrapper();
			App.ProcessingDialog.ClosedEvent += new BRIVABEX.Dialogs.ClosedEventDelegate(this.ProcessingDialog_ClosedEvent);
			App.ProcessingDialog.Show();
			if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("Connecting...",0,0,0,"");}

			StartupCommand = "";
			ProcessCommand = "";
			FinishCommand = "";

			// Get Operation Commands

			App.LoadBatchSettings();

			StartupCommand = App.SettingsDocument.GetOperation("StartupCommand");
			ProcessCommand = App.SettingsDocument.GetOperation("ProcessCommand");
			FinishCommand = App.SettingsDocument.GetOperation("FinishCommand");

			// Get Process Commands
			
			StartupCommand = StartupCommand.Replace("\r\n", ";").Trim();
			// Line breaks become keyin separators, e.g. "A\r\nB" becomes "A;B". The startup
			// command above is treated the same way.
			ProcessCommand = ProcessCommand.Replace("\r\n", ";").Trim();
			FinishCommand = FinishCommand.Replace("\r\n", ";").Trim();

			// An empty startup or process command falls back to the DRALELIN BATCH NEXT keyin. An
			// empty finish command stays empty, which makes Messenger_BatchFinish call EndBatch
			// directly.
			if (StartupCommand.Length <= 0)
				StartupCommand = "DRALELIN BATCH NEXT";

			if (ProcessCommand.Length <= 0)
				ProcessCommand = "DRALELIN BATCH NEXT";


			// Start Batch Process

			App.SendMessage("PrepareForBatchProcess");

			

			if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"Creating temporary design file...");}
			if (!App.CreateTemporaryDesignFile())
			{
				EndBatch();
				return;
			}
			else
			{
				if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"(ok) Created: " + App.TempDgnFilePath);}
			}

			if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"Opening temporary design file...");}

			if (!App.OpenDesignFile(App.TempDgnFilePath, true))
			{
				EndBatch();
				return;
			}
			else
			{
				string current_design_file_path = App.SendMessage("GetCurrentDesignFilePath");
				if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"(ok) Opened: " + current_design_file_path);}
			}

			if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"Generate list of files...");}

			// If LoadFiles throws, e.g. the CANCEL raised when the user asks to exit, the exit
			// keyin is posted and neither the list file nor the startup keyin is produced.
			if (App.FilesToProcess.Files == null || App.FilesToProcess.Files.Count <= 0)
			{
				try
				{
					App.FilesToProcess.LoadFiles();
				}
				catch
				{
					App.Messaging.Messenger.PostMessage("SendKeyin:DRALELIN BATCH EXIT");
					return;
				}
			}

			// Writing the list file also records the stamp that LoadListFile compares against
			// later.
			App.FilesToProcess.GenerateListFile();
			if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"(ok) Created: " + App.FilesToProcess.ListFilePath);}

			if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"Sending startup command...");}
			App.SendMessage("SendKeyin:" + StartupCommand);
		}

		/// <summary>
		/// FileIndex runs from 0 to Count, and the call where it equals Count finishes the batch.
		/// For 3 files, the calls with index 0, 1 and 2 open files, and the call with index 3
		/// finishes.
		/// </summary>
		internal void Messenger_BatchNext()
		{
			FileIndex++;

			if (FileIndex == 0)
			{
				// On the first step only, the list is re-read from the list file if its stamp has
				// changed since GenerateListFile wrote it.
				App.FilesToProcess.LoadListFile();

				if (App.ProcessingDialog.UserRequestedExit)
				{
					// User requested to exit while loading the list of files
					EndBatch();
					return;
				}
			}
			if (App.FilesToProcess.Files.Count <= 0)
			{
				if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("No design files to process",0,0,0,"");}
				EndBatch();
				return;
			}

			// From the second call on, AppendFileNode runs one call after each file's
			// CreateFileNode, including the final call past the last file.
			if (FileIndex >= 1)
				App.ProcessDocument.AppendFileNode();
			
			if (FileIndex >= App.FilesToProcess.Files.Count)
			{
				App.ProcessingDialog.SetDisplay("",App.FilesToProcess.Files.Count,FileIndex+1,App.ProcessDocument.ErrorCount,"");
				Messenger_BatchFinish();
			}
			else
			{
				string filepath = App.FilesToProcess.Files[FileIndex].ToString();

				App.ProcessDocument.CreateFileNode(filepath);

				if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay(filepath,App.FilesToProcess.Files.Count,FileIndex+1,App.ProcessDocument.ErrorCount,"Opening design file...");}

				if (App.ProcessingDialog.UserRequestedExit)
				{
					// User requested to exit
					EndBatch();
					return;
				}

				OpenNextDesignFile(filepath);
			}

		}

		/// <summary>
		/// A file that fails to open is passed over by calling Messenger_BatchNext directly, so
		/// consecutive unopenable files nest one call level each.
		/// </summary>
		private void OpenNextDesignFile(string filepath)
		{
			if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,filepath);}

			if (!App.OpenDesignFile(filepath, false))
			{
				Messenger_BatchNext();
			}
			else
			{
				string current_design_file_path = App.SendMessage("GetCurrentDesignFilePath");
				if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"(ok) Opened: " + current_design_file_path);}

				if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay("",-1,-1,-1,"Sending process command...");}
				App.SendMessage("SendKeyin:" + ProcessCommand);
			}
		}

		/// <summary>
		/// Without a finish command, EndBatch is called straight away.
		/// </summary>
		internal void Messenger_BatchFinish()
		{
			if (FinishCommand.Length > 0)
			{
				App.SendMessage("SendKeyin:" + FinishCommand);
			}
			else
			{
				EndBatch();
			}
		}

		/// <summary>
		/// Errors while saving or reporting are swallowed so that UnloadMicroStation still runs.
		/// </summary>
		internal void Messenger_BatchExit()
		{
			try
			{
				App.ProcessDocument.UpdateFileProcessTime();
				App.ProcessDocument.Doc.Save(App.ProcessDocument.DocPath);
				CreateSummaryReport();
				if (ShowSummaryReport)
					RunSummaryReport();
			}
			catch
			{
			}
			
			App.UnloadMicroStation();
		}

		private void ProcessingDialog_ClosedEvent()
		{
		}

		/// <summary>
		/// Ends the run by posting the exit keyin instead of calling Messenger_BatchExit itself.
		/// </summary>
		internal void EndBatch()
		{
			App.Messaging.Messenger.PostMessage("SendKeyin:DRALELIN BATCH EXIT");
		}

		/// <summary>
		/// Fills the placeholders in the embedded Summary.htm template and inserts one TableRow row
		/// per file into its tables. The result is saved to the configured path, and a save error
		/// is shown in a message box.
		/// </summary>
		internal void CreateSummaryReport()
		{
			string summary_report_path = App.SettingsDocument.GetSummaryReportPath();

			// report template
			string report = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("BRIVABEX.App.Reports.Process.Summary.htm");
			
			// process date
			report = report.Replace("[[Process_DateTime]]", DateTime.Now.ToString());

			// file counts
			report = report.Replace("[[FileCount_Found]]", App.FilesToProcess.TotalFileCount.ToString());
			report = report.Replace("[[FileCount_Success]]", App.ProcessDocument.SuccessCount.ToString());
			report = report.Replace("[[FileCount_Skipped]]", App.ProcessDocument.SkippedCount.ToString());
			report = report.Replace("[[FileCount_Error]]", App.ProcessDocument.ErrorCount.ToString());
			// The processed count is successes plus errors only; e.g. 5 successes, 2 skipped and 1
			// error give 6.
			report = report.Replace("[[FileCount_Processed]]", (App.ProcessDocument.SuccessCount + App.ProcessDocument.ErrorCount).ToString());

			// process labels
			bool subfolders = App.SettingsDocument.GetDesignFilesSubfolders();
			if (subfolders)
				report = report.Replace("[[Process_Subfolders]]", "yes");
			else
				report = report.Replace("[[Process_Subfolders]]", "no");
			
			string folder_label = "Folder processed:";
			string folderpath = App.SettingsDocument.GetDesignFilesFolderPath();
			// With no folder configured, the report names the list file as its input instead.
			if (folderpath.Length <= 0)
			{
				folder_label = "File list processed:";
				folderpath = App.SettingsDocument.GetDesignFiles("ListFile");
			}
			report = report.Replace("[[Process_InputLabel]]", folder_label);
			report = report.Replace("[[Process_Input]]", folderpath);

			string report_table_template = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("BRIVABEX.App.Reports.Process.Summary.TableRow.txt");
			int index=-1;
			int insert_index=0;

			// Rows go in just before the last </table>. Each row is inserted at the same index, so
			// later rows land above earlier ones and the files appear in reverse order.
			insert_index = report.LastIndexOf("</table>"); // successfully processed files
			if (insert_index > 0)
			{
				for (index = 0; index < App.ProcessDocument.SuccessCount; index++)
				{
					XmlNode file_note = (XmlNode) App.ProcessDocument.SuccessFileNodes[index];
					
					string row = report_table_template.Replace("[[Filepath]]", App.ProcessDocument.SuccessFilePaths[index].ToString());
					row = row.Replace("[[Start_Time]]", BRIVABEX.Helpers.XmlHelper.GetAttributeValue(file_note, "start_time"));
					row = row.Replace("[[Process_Time]]", BRIVABEX.Helpers.XmlHelper.GetAttributeValue(file_note, "process_time"));

					report = report.Substring(0, insert_index) + row + report.Substring(insert_index);
				}
			}

			// Searching backward from the previous insertion point finds the preceding </table>,
			// since the text before that point is unchanged by the inserts. The template's tables
			// therefore fill from the last one back: successes, then skipped, then errors.
			insert_index = report.LastIndexOf("</table>", insert_index); // skipped files
			if (insert_index > 0)
			{
				for (index = 0; index < App.ProcessDocument.SkippedCount; index++)
				{
					XmlNode file_note = (XmlNode) App.ProcessDocument.SkippedFileNodes[index];
					
					string row = report_table_template.Replace("[[Filepath]]", App.ProcessDocument.SkippedFilePaths[index].ToString());
					// Skipped files carry no timing, so their time cells are left blank.
					row = row.Replace("[[Start_Time]]", "");
					row = row.Replace("[[Process_Time]]", "");

					report = report.Substring(0, insert_index) + row + report.Substring(insert_index);
				}
			}

			insert_index = report.LastIndexOf("</table>",insert_index); // error columns
			if (insert_index > 0)
			{
				for (index = 0; index < App.ProcessDocument.ErrorCount; index++)
				{
					XmlNode file_note = (XmlNode) App.ProcessDocument.ErrorFileNodes[index];
				
					string row = report_table_template.Replace("[[Filepath]]", App.ProcessDocument.ErrorFilePaths[index].ToString());
					row = row.Replace("[[Start_Time]]", BRIVABEX.Helpers.XmlHelper.GetAttributeValue(file_note, "start_time"));
					row = row.Replace("[[Process_Time]]", BRIVABEX.Helpers.XmlHelper.GetAttributeValue(file_note, "process_time"));


					report = report.Substring(0, insert_index) + row + report.Substring(insert_index);
				}
			}

			try
			{
				BRIVABEX.Helpers.StringHelper.SaveToFile(report, summary_report_path);
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message);
			}

		}

		internal void RunSummaryReport()
		{
			string summary_report_path = App.SettingsDocument.GetSummaryReportPath();
			try
			{
				// The report is launched only if the file exists; a launch error is shown in a
				// message box.
				if (File.Exists(summary_report_path))
				{
					Process process = new Process();
					process.EnableRaisingEvents = false;
					process.StartInfo.FileName = summary_report_path;
					process.StartInfo.Arguments = "";
					process.Start();
				}
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message);
			}
		}
	}

	/// <summary>
	/// Builds the list of design files for a batch from a folder walk or a list file, filters it,
	/// and mirrors it to a text file in the temp folder.
	/// </summary>
	internal class FilesToProcess
	{
		internal Application App;
		internal ArrayList Files;

		internal string RootFolderPath = "";
		internal string ListFilePath = "";
		private string MicroStationVersion = "";
		/// <summary>
		/// A value of zero or less makes V7 design files logged as skipped instead of queued.
		/// </summary>
		private int MicroStationV8OpenMethod;
		private string ListFileTimeStamp = "";
		private bool Reprocessing;

		/// <summary>
		/// Counts queued files plus V7 files logged as skipped. Files dropped by the exclude lists,
		/// the format check or the reprocess check are not counted.
		/// </summary>
		internal int TotalFileCount;
		private string[] ExcludeFiles;
		private string[] ExcludeFolders;

		internal FilesToProcess(Application app)
		{
			this.App = app;
		}

		internal void LoadFiles()
		{
			// Start-Read Attributes of XML Settings File

			MicroStationVersion = App.SettingsDocument.GetMicroStation("Version");
			MicroStationV8OpenMethod = App.SettingsDocument.GetMSV8OpenV7Files();
			Reprocessing = App.SettingsDocument.GetReprocessing();

			// End-Read Attributes of XML Settings File


			Files = new ArrayList();
			TotalFileCount = 0;

			string folderpath = App.SettingsDocument.GetDesignFiles("Folder");
			string filelist_path = App.SettingsDocument.GetDesignFiles("ListFile");

			bool process_subfolders = App.SettingsDocument.GetDesignFilesSubfolders();

			// cache list of file and folder names to exclude
			string files = App.SettingsDocument.GetDesignFiles("ExcludeFiles");
			// Line breaks and semicolons both separate names, e.g. "a.dgn\r\nb.dgn" splits into
			// a.dgn and b.dgn. An empty setting yields a single empty entry.
			files = files.Replace("\r\n", ";"); // for backward compatibility
			ExcludeFiles = files.Split(';');

			string folders = App.SettingsDocument.GetDesignFiles("ExcludeFolders");
			folders = folders.Replace("\r\n", ";"); // for backward compatibility
			ExcludeFolders = folders.Split(';');



			// A configured folder takes precedence over a list file; with neither, Files stays
			// empty.
			if (folderpath.Length > 0)
			{
				RootFolderPath = folderpath;
				CycleThroughFiles(folderpath, process_subfolders);
			}
			else if (filelist_path.Length > 0)
			{
				RootFolderPath = Directory.GetParent(filelist_path).FullName;
				ProcessListFile(filelist_path);
			}
		}

		internal void GenerateListFile()
		{
			// Any error is swallowed, and in that case the stored stamp is not updated.
			try
			{
				// The fixed name is appended to TempFolderPath without adding a separator, and
				// LoadListFile reads the same path.
				ListFilePath = App.TempFolderPath + "BRIVABEX.Batch.FileList.txt";

				FileInfo listfile = new FileInfo(ListFilePath);
				StreamWriter sw = listfile.CreateText();
				foreach (String s in App.FilesToProcess.Files)
				{
					sw.WriteLine(s);
				}
				sw.Flush();
				sw.Close();
				sw = null;
				listfile = null;

				ListFileTimeStamp = App.GetFileStamp(ListFilePath);
			}
			catch {}
		}

		internal void LoadListFile()
		{
			string list_file_path = App.TempFolderPath + "BRIVABEX.Batch.FileList.txt";
			string list_file_stamp = App.GetFileStamp(list_file_path);

			// An unchanged stamp keeps the in-memory list. Any other stamp clears the list and
			// re-reads the file if it exists, with the temp folder as RootFolderPath.
			if (list_file_stamp == ListFileTimeStamp)
				return;

			Files = new ArrayList();
			TotalFileCount = 0;

			if (File.Exists(list_file_path))
			{
				RootFolderPath = Directory.GetParent(list_file_path).FullName;
				ProcessListFile(list_file_path);
			}
		}

		/// <summary>
		/// Each line goes through the same file, folder or pattern resolution as a configured
		/// folder, always including subfolders.
		/// </summary>
		private void ProcessListFile(string filelist_path)
		{
			FileInfo listfile = new FileInfo(filelist_path);
			StreamReader sr = listfile.OpenText(); 

			String filepath;
			while ((filepath = sr.ReadLine()) != null) 
			{ 
				CycleThroughFiles(filepath);
			}
			sr.Close();
		}

		private void CycleThroughFiles(string path)
		{
			CycleThroughFiles(path, "", true);
		}
		private void CycleThroughFiles(string path, bool process_subfolders)
		{
			CycleThroughFiles(path, "", process_subfolders);
		}
		/// <summary>
		/// Tries the path as a file, then as a folder, then as folder plus search pattern; errors
		/// are swallowed, and a folder that cannot be listed is passed over.
		/// </summary>
		private void CycleThroughFiles(string path, string search_pattern, bool process_subfolders)
		{
			path = path.Trim();

			// Inside a folder walk, this exception is caught by the enclosing level's catch, which
			// returns, so the walk unwinds level by level. It only leaves the method when raised
			// at the outermost call, such as for the next line of a list file.
			if (App.ProcessingDialog.UserRequestedExit)
			{
				// User requested to exit
				throw new System.Exception("CANCEL");
			}

			//check if path is a file!
			try
			{
				if (File.Exists(path))
				{
					AddFileToProcessList(path);
					return;
					}
			}
			catch
			{
			}

			//search the directory for files and sub-directories
			try
			{
				if (Directory.Exists(path))
					{
					DirectoryInfo current_folder = new DirectoryInfo(path);
					string foldername = current_folder.Name;

					// check if excluded folder
					foreach (string exclude_folder in ExcludeFolders)
					{
						// A folder whose own name matches an exclude entry is skipped with its
						// whole subtree, and this includes the starting folder.
						if (BRIVABEX.Helpers.StringHelper.CompareFilename(foldername, exclude_folder))
							return;
					}


					string[] files;
					if (search_pattern.Length > 0)
						files = Directory.GetFiles(path, search_pattern);
					else
						files = Directory.GetFiles(path);

					// Each listed file is passed back through this method, so it hits the
					// File.Exists branch and then the checks in AddFileToProcessList.
					foreach (string filepath in files)
					{
						CycleThroughFiles(filepath, search_pattern, process_subfolders);
					}

					if (process_subfolders)
					{
						// Subfolders inherit the search pattern, so "*.dgn" applies at every
						// level.
						string[] folders = Directory.GetDirectories(path);
						foreach (string folderpath in folders)
						{
							CycleThroughFiles(folderpath, search_pattern, process_subfolders);

						}
					}
					return;
					}
			}
			catch
			{
				// A folder that throws while being listed ends only this level; files already
				// gathered are kept.
				return;
			}


			//If we didn't find a directory or file, maybe the last part is a search pattern?
			try
			{
				string folderpath = "";

				//normalize separators
				path = path.Replace("/","\\");
				path = path.Trim();
				path = path.TrimEnd('\\');

				//extract search pattern
				int index = path.LastIndexOf("\\");
				// For "C:\dgn\*.dgn", the split gives folder "C:\dgn\" and pattern "*.dgn". A path
				// with no backslash after its first character leaves folderpath empty, and nothing
				// is added.
				if (index > 0 && index + 1 < path.Length)
				{
					folderpath = path.Substring(0, index + 1);
					search_pattern = path.Substring(index + 1);
				}
				if (Directory.Exists(folderpath))
					{
					CycleThroughFiles(folderpath, search_pattern, process_subfolders);
					}
			}
			catch
			{
			}

			//we didn't find a file, folder, or pattern that we can use so we do nothing
		}

		private void AddFileToProcessList(string filepath)
		{
			// check if file is excluded
			string filename = Path.GetFileName(filepath);
			foreach (string exclude_file in ExcludeFiles)
			{
				if (BRIVABEX.Helpers.StringHelper.CompareFilename(filename, exclude_file))
					return;
			}
	


			// figure out format type
			string app_command = "GetDesignFileFormat:" + filepath;
			// The format is returned as a string through the messenger. Empty, "?" and "DXF"
			// results drop the file without logging it.
			string design_file_format = App.Messaging.Messenger.SendMessage(app_command);
			if (design_file_format.Length <= 0)
				return; // invalid file format
			if (design_file_format == "?")
				return; // invalid file format
			if (design_file_format == "DXF")
				return;  // not recognized as a design file

			// If MicroStation V8 OpenMethod = False, and is v7, then skip and log the file

			if (design_file_format == "DGN.V7" && MicroStationV8OpenMethod <= 0)
			{
				// The file is logged as skipped and counted, but not queued.
				App.ProcessDocument.AppendSkippedFile(filepath, "V7 Design File");
				TotalFileCount++;
				return;
			}

			//filter out if file is already procssed
			if (Reprocessing)
			{
				// With reprocessing on, AllowFileReprocess decides per file, and a refused file is
				// dropped without being counted.
				if (!App.ProcessDocument.AllowFileReprocess(filepath))
				{
					return;
				}
			}
			
			
			//We found a design file to process
			Files.Add(filepath);
			TotalFileCount++;
			if (App.ProcessingDialog != null) {App.ProcessingDialog.SetDisplay(filepath,Files.Count,0,0,"Loading list of files to process...");}
		}
	}

}
