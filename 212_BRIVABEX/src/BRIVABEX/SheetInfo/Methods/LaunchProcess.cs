/*
 * Runs an external batch job over the index file's folder while the host has a temporary design
 * file open, then reopens the user's file and loads the index the job produced. StartAndWait
 * stores the request, records the current design path, creates and opens the temporary file, and
 * returns at once; the remaining work runs on UI timer ticks. A 100 ms poll waits for that open to
 * complete and is followed by one 750 ms delay. The wait tick then writes two XML files from
 * embedded templates and runs the batch processor to completion. ReturnToSavedDgn and a second
 * poll reopen the saved file, after which ProcessingFinished loads the index and raises
 * ProcessingFinishedEvent.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Xml;
using System.Diagnostics;
using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo;

namespace BRIVABEX.SheetInfo.Methods
{
	internal class LaunchProcess
	{
		/// <summary>
		/// Raised at the end of ProcessingFinished, and only after the index file was found and
		/// loaded; paths that return earlier never raise it.
		/// </summary>
		internal event ProcessingFinishedDelegate ProcessingFinishedEvent;

		internal Application App;
		internal BRIVABEX.SheetInfo.Methods._LaunchProcess.CreateIndex CreateIndex;
		internal BRIVABEX.SheetInfo.Methods._LaunchProcess.Renumbering Renumbering;
		internal BRIVABEX.SheetInfo.Methods._LaunchProcess.Revisions Revisions;

		/// <summary>
		/// The design file that was open when StartAndWait was called; ReturnToSavedDgn reopens it
		/// after the batch run.
		/// </summary>
		internal string SavedDgnFilePath = "";
		internal System.Windows.Forms.Timer OpenTempDgnTimer;
		internal System.Windows.Forms.Timer OpenTempDgnWaitTimer;
		internal System.Windows.Forms.Timer OpenSavedDgnTimer;
		/// <summary>
		/// Counts empty replies in whichever poll is running; both polls share it, and it is reset
		/// to 0 before each one starts.
		/// </summary>
		internal int FailCount;
		/// <summary>
		/// When true, "-r " is placed in front of the host parameters in the batch settings.
		/// </summary>
		internal bool RunReadOnly;
		/// <summary>
		/// These four values go into the batch process XML as Command and Parameter1 to Parameter3.
		/// IndexFullPath also picks the folder to process, is passed in the startup command, and is
		/// the file loaded at the end.
		/// </summary>
		internal string Command;
		internal string IndexType;
		internal string IndexFullPath;
		internal string DgnFullPath;

		internal LaunchProcess(Application app)
		{
			this.App = app;
			this.CreateIndex = new BRIVABEX.SheetInfo.Methods._LaunchProcess.CreateIndex(app);
			this.Renumbering = new BRIVABEX.SheetInfo.Methods._LaunchProcess.Renumbering(app);
			this.Revisions = new BRIVABEX.SheetInfo.Methods._LaunchProcess.Revisions(app);
		}

		/// <summary>
		/// Returns before any batch work is done; the work continues on timer ticks. Each failure
		/// here shows a message and returns without raising ProcessingFinishedEvent.
		/// </summary>
		internal void StartAndWait(bool run_readonly, string command, string index_type, string index_fullpath, string dgn_fullpath)
		{
			this.RunReadOnly = run_readonly;
			this.Command = command;
			this.IndexType = index_type;
			this.IndexFullPath = index_fullpath;
			this.DgnFullPath = dgn_fullpath;

			// Recorded first so that ReturnToSavedDgn can reopen this file after the temporary one
			// has been opened.
			SavedDgnFilePath = this.App.SendMessage("GetCurrentDesignFilePath");

			if (!this.App.CreateTemporaryDesignFile(null))
			{
				MessageBox.Show("Unable to create temporary design file.\n\n" + this.App.TempDgnFilePath);
				return;
			}

			// An empty reply means the open request was accepted; any other text is an error and
			// is shown to the user.
			string openerr = this.App.SendMessage("OpenMicroStationDesignFile:" + this.App.TempDgnFilePath);
			if (openerr != "")
			{
				MessageBox.Show("Unable to open temporary design file: " + openerr + "\n\n" + this.App.TempDgnFilePath);
				return;
			}

			this.FailCount = 0;

			// A new timer is created on every run, each wired to its own tick handler.
			this.OpenTempDgnTimer = new System.Windows.Forms.Timer();
			this.OpenTempDgnTimer.Interval = 100;
			this.OpenTempDgnTimer.Tick += new System.EventHandler(this.OpenTempDgnTimer_Tick);
			this.OpenTempDgnTimer.Start();
		}

		/// <summary>
		/// Polls until the temporary file has opened. The timer is stopped first so ticks cannot
		/// overlap while the host is queried, and it is started again only to poll once more.
		/// </summary>
		private void OpenTempDgnTimer_Tick(object sender, System.EventArgs e)
		{
			this.OpenTempDgnTimer.Stop();

			string result = this.App.SendMessage("OpenMicroStationDesignFile_Finished");

			// An empty reply counts as a failure. The 51st one ends the poll, after roughly five
			// seconds at 100 ms per tick, and goes to ProcessingFinished without running the
			// batch.
			if (result == "")
			{
				this.FailCount++;
				if (this.FailCount <= 50)
				{
					this.OpenTempDgnTimer.Start();
					return;
				}
				else
				{
					MessageBox.Show("Unable to open temporary design file.");
					this.ProcessingFinished();
					return;
				}
			}
			else if (result == "False")
			{
				// "False" means the open is still in progress; this retries without raising
				// FailCount, so this case can poll without limit.
				this.OpenTempDgnTimer.Start();
				return;
			}

			// Any other reply means the open has finished. One more 750 ms delay passes before the
			// batch work starts.
			this.OpenTempDgnWaitTimer = new System.Windows.Forms.Timer();
			this.OpenTempDgnWaitTimer.Interval = 750;
			this.OpenTempDgnWaitTimer.Tick += new System.EventHandler(this.OpenTempDgnWaitTimer_Tick);
			this.OpenTempDgnWaitTimer.Start();
		}

		/// <summary>
		/// Clears the single-sheet view and minimizes the host, builds the command strings and both
		/// XML files in the temp folder, and runs the batch processor until it exits. It then
		/// reloads the log and starts the return to the saved design file.
		/// </summary>
		private void OpenTempDgnWaitTimer_Tick(object sender, System.EventArgs e)
		{
			XmlDocument batchsettingsdoc = null;
			string batchsettingspath = "";
			string batchsettingsdata = "";

			XmlDocument batchprocessdoc = null;
			string batchprocesspath = "";
			string batchprocessdata = "";

			string msapath = "";
			string batchprocessorpath = "";
			string msasettingspath = "";
			string msaname = "";
			string msaparam = "";
			string userNameVariable = "";
			string userName = "";

			string cmbatch_startup = "";
			string cmbatch_process = "";
			string cmbatch_finish = "";

			string configpath = "";

			string ignore_files = "";
			string ignore_folders = "";
			string target_folder = "";
			string error_msg = "";

			// Stopped first so this one-shot timer ticks only once.
			this.OpenTempDgnWaitTimer.Stop();

			this.App.MainForm.SingleView.ClearAll();

			this.App.SendMessage("MinimizeMicroStation");

			XmlNode logging_node = this.App.AppendLogEntryNode("LaunchProcess.StartAndWait");

			// Get paths.
			msapath = this.App.GetMicroStationExePath();
			batchprocessorpath = this.App.GetBatchProcessorExePath();

			configpath = System.AppDomain.CurrentDomain.BaseDirectory;
			// Both macro files are read from the application's base directory.
			msasettingspath = configpath + "SheetInfo.ma";
			msaname = configpath + "PeltelinConfig.ma";

			// Build macro parameters with the project index path.
			cmbatch_startup = "MDL UNLOAD OLECNTR";
			// The startup string chains three host commands separated by ';': an unload, a load of
			// the config macro with the index path as its argument, and a load of the settings
			// macro with its startup argument. The process and finish strings each load the same
			// settings macro with their own argument.
			cmbatch_startup += ";MDL LOAD \"" + msaname + "\" \"" + this.IndexFullPath + "\"";
			cmbatch_startup += ";MDL LOAD \"" + msasettingspath + "\" ?CMBATCH-STARTUP";

			cmbatch_process = "MDL LOAD \"" + msasettingspath + "\" ?CMBATCH-PROCESS";

			cmbatch_finish = "MDL LOAD \"" + msasettingspath + "\" ?CMBATCH-FINISH";

			// Get MicroStation user name.
			userNameVariable = this.App.SendMessage("ExpandConfigValue:_USTN_USERNAME");
			// _USTN_USERNAME is required and becomes the -wu argument; without it the run stops and
			// the original file is reopened.
			if (userNameVariable.Length > 0)
			{
				userNameVariable = userNameVariable.Trim().ToUpper();
			}
			else
			{
				MessageBox.Show("_USTN_USERNAME not defined.");
				this.ReturnToSavedDgn();
				return;
			}

			// Get MicroStation cad user name.
			userName = this.App.SendMessage("ExpandConfigValue:_USTN_USER");
			// _USTN_USER is optional; when it is empty, no user argument is added below.
			if (userName.Length > 0)
			{
				userName = userName.Trim().ToUpper();
			}

			this.App.AppendLogEntry(logging_node, "Retrieved path and user settings.");


			// Get index folder path.
			target_folder = "";
			// The batch runs over the index file's folder. A path that can't be parsed leaves the
			// folder empty and the run stops below.
			try
			{
				// Example: for C:\P\index.xml the folder becomes C:\P.
				FileInfo file = new System.IO.FileInfo(this.IndexFullPath);
				target_folder = file.Directory.FullName;
			}
			catch
			{
				target_folder = "";
			}

			if (target_folder.Length <= 0)
			{
				error_msg = "Unable to determine directory for index file path:\n" + this.IndexFullPath;
				MessageBox.Show(error_msg);
				this.ReturnToSavedDgn();
				return;
			}

			// Get ignore file and folder list.
			ignore_files = this.App.Settings.GetIndexingIgnoreFiles();
			ignore_folders = this.App.Settings.GetIndexingIgnoreFolders();


			// Create batch settings document.
			this.App.AppendLogEntry(logging_node, "Create batch settings document...");

			try
			{
				// The template comes from an embedded resource, and each XPath below replaces one
				// element's text. Any failure while loading, setting or saving is rethrown as a
				// new exception with a message prefix.
				batchsettingsdoc = new System.Xml.XmlDocument();
				batchsettingsdata = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.BatchSettings.xml");
				batchsettingsdoc.LoadXml(batchsettingsdata);

				string xpath = "";

				// MicroStation.FilePath
				xpath = "/BatchSettingsDocument/MicroStation/FilePath";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, msapath);

				// MicroStation.CommandLine.Parameters
				msaparam = "\"-wsPELTELIN_OVERVU=0\"";
				if (userName.Length > 0)
				{
					if (msaparam.Length > 0) msaparam += " ";
					// Backslashes become forward slashes, e.g. AB\CD turns into AB/CD.
					userName = userName.Replace('\\', '/');
					msaparam += "\"-ws_USTN_USER=" + userName + "\"";
				}

				if (this.App.TempFolderPath.Length > 0)
				{
					if (msaparam.Length > 0) msaparam += " ";
					msaparam += "\"-wsPELTELIN_SHEETINFO_TEMP=" + this.App.TempFolderPath + "\"";
				}

				if (msaparam.Length > 0) msaparam += " ";
				msaparam += "\"-wu" + userNameVariable + "\"";
				// "-r" goes in front of everything else and is not quoted.
				if (this.RunReadOnly) msaparam = "-r " + msaparam;

				xpath = "/BatchSettingsDocument/MicroStation/Parameters";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, msaparam);

				// DesignFiles.ListFile
				xpath = "/BatchSettingsDocument/DesignFiles/ListFile";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, "");

				// DesignFiles.Folder
				xpath = "/BatchSettingsDocument/DesignFiles/Folder";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, target_folder);

				// DesignFiles.ExcludeFiles
				xpath = "/BatchSettingsDocument/DesignFiles/ExcludeFiles";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, ignore_files);

				// DesignFiles.ExcludeFolders
				xpath = "/BatchSettingsDocument/DesignFiles/ExcludeFolders";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, ignore_folders);

				// Operations.StartupCommand
				xpath = "/BatchSettingsDocument/Operations/StartupCommand";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, cmbatch_startup);

				// Operations.ProcessCommand
				xpath = "/BatchSettingsDocument/Operations/ProcessCommand";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, cmbatch_process);

				// Operations.FinishCommand
				xpath = "/BatchSettingsDocument/Operations/FinishCommand";
				XmlHelper.SetInnerText(batchsettingsdoc, xpath, cmbatch_finish);
				
				// The file name is appended straight to TempFolderPath, so that path must end in a
				// separator for the file to be created inside the folder.
				batchsettingspath = this.App.TempFolderPath + "SheetInfo_BatchSettings.xml";
				batchsettingsdoc.Save(batchsettingspath);
			}
			catch (System.Exception ex)
			{
				error_msg = "Unable to load batch settings document.\n\n" + ex.Message;
				throw new System.Exception(error_msg);
			}
			
			this.App.AppendLogEntry(logging_node, "Batch settings document created.", batchsettingspath);


			// Create batch process document.
			this.App.AppendLogEntry(logging_node, "Create batch process document...");

			try
			{
				batchprocessdoc = new System.Xml.XmlDocument();
				batchprocessdata = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.BatchProcess.xml");
				batchprocessdoc.LoadXml(batchprocessdata);

				string xpath = null;

				// BatchProcessDocument.Command
				xpath = "/BatchProcessDocument/Command";
				XmlHelper.SetInnerText(batchprocessdoc, xpath, this.Command);

				// BatchProcessDocument.Parameter1
				xpath = "/BatchProcessDocument/Parameter1";
				XmlHelper.SetInnerText(batchprocessdoc, xpath, this.IndexType);

				// BatchProcessDocument.Parameter2
				xpath = "/BatchProcessDocument/Parameter2";
				XmlHelper.SetInnerText(batchprocessdoc, xpath, this.IndexFullPath);

				// BatchProcessDocument.Parameter3
				xpath = "/BatchProcessDocument/Parameter3";
				XmlHelper.SetInnerText(batchprocessdoc, xpath, this.DgnFullPath);

				batchprocesspath = this.App.TempFolderPath + "SheetInfo_BatchProcess.xml";
				batchprocessdoc.Save(batchprocesspath);
			}
			catch (System.Exception ex)
			{
				error_msg = "Unable to load batch process document.\n\n" + ex.Message;
				throw new System.Exception(error_msg);
			}
			
			this.App.AppendLogEntry(logging_node, "Batch process document created.", batchprocesspath);

			this.App.AppendLogEntry(logging_node, "Open temporary design file and minimize MicroStation...");
			
			string args;
			// Only the settings path goes on the command line; the process document is in the same
			// temp folder under a fixed name.
			args = "|BATCH=" + batchsettingspath;

			this.App.AppendLogEntry(logging_node, "Launch second process...", batchprocessorpath + " " + args);

			Process proc = new Process();
			proc.EnableRaisingEvents = false;
			proc.StartInfo.FileName = batchprocessorpath;
			proc.StartInfo.Arguments = args;
			// WaitForExit blocks the UI thread, so the form does not respond until the batch
			// processor exits.
			proc.Start();
			proc.WaitForExit();

			try
			{
				// When the log file exists, it replaces the in-memory log document. Load errors
				// are ignored so that the return to the saved file still happens.
				if (System.IO.File.Exists(this.App.LoggingDocFullPath))
				{
					this.App.LoggingDoc.Load(this.App.LoggingDocFullPath);
				}
			}
			catch
			{
			}

			logging_node = this.App.AppendLogEntryNode("LaunchProcess.StartAndWait", true);
			this.App.AppendLogEntry(logging_node, "Restore MicroStation and return to original design file.", this.SavedDgnFilePath);

			this.ReturnToSavedDgn();
		}

		/// <summary>
		/// Restores the host and reopens the user's design file; the timer then finishes the run.
		/// </summary>
		private void ReturnToSavedDgn()
		{
			this.App.SendMessage("RestoreMicroStation");

			// If the reopen request is refused, the message is shown and ProcessingFinished is
			// never called, so no index is loaded and the event is not raised.
			string res = this.App.SendMessage("OpenMicroStationDesignFile:" + this.SavedDgnFilePath);
			if (res != "")
			{
				MessageBox.Show("Unable to open original design file: " + res + "\n\n" + this.SavedDgnFilePath);
				return;
			}

			this.FailCount = 0;

			this.OpenSavedDgnTimer = new System.Windows.Forms.Timer();
			this.OpenSavedDgnTimer.Interval = 100;
			this.OpenSavedDgnTimer.Tick += new System.EventHandler(this.OpenSavedDgnTimer_Tick);
			this.OpenSavedDgnTimer.Start();
		}

		/// <summary>
		/// Follows the same rules as the temporary-file poll: "False" retries without counting, the
		/// 51st empty reply gives up, and any other reply means the saved file is open.
		/// </summary>
		private void OpenSavedDgnTimer_Tick(object sender, System.EventArgs e)
		{
			this.OpenSavedDgnTimer.Stop();

			string result = this.App.SendMessage("OpenMicroStationDesignFile_Finished");

			if (result == "")
			{
				this.FailCount++;
				if (this.FailCount <= 50)
				{
					this.OpenSavedDgnTimer.Start();
					return;
				}
				else
				{
					// Giving up still calls ProcessingFinished, so an index that was written is
					// loaded even though the original file did not reopen.
					MessageBox.Show("Unable to open original design file.");
					this.ProcessingFinished();
					return;
				}
			}
			else if (result == "False")
			{
				this.OpenSavedDgnTimer.Start();
				return;
			}

			this.ProcessingFinished();
		}
		
		private void ProcessingFinished()
		{
			// Turning TopMost on and then off brings the main form to the front without leaving it
			// pinned above other windows.
			this.App.MainForm.TopMost = true;
			this.App.MainForm.TopMost = false;
			// The window handle is sent as its decimal string.
			this.App.SendMessage("SetFocus:" + this.App.MainForm.Handle.ToString());			
			
			// If the index file is missing, this returns after the message; App.Index keeps its
			// previous contents and the event is not raised.
			if (!System.IO.File.Exists(this.IndexFullPath))
			{
				this.App.ShowMessageBox("\nError occurred.  Index file wasn't created.");
				return;
			}
			
			// IndexFullPath is set before the XML is loaded, so malformed XML throws with the new
			// path already stored and the views not yet reloaded.
			this.App.Index.IndexFullPath = this.IndexFullPath;
			this.App.Index.IndexXmlDoc = new System.Xml.XmlDocument();
			this.App.Index.IndexXmlDoc.Load(this.IndexFullPath);
			this.App.Index.IndexType = this.IndexType;

			this.App.MainForm.LoadNavigatorIndex(this.IndexFullPath);

			// Switches to the first tab before the form is refreshed and focused and the sheets
			// are loaded.
			this.App.MainForm.tabControl1.SelectedIndex = 0;
			this.App.MainForm.Refresh();
			this.App.MainForm.Focus();
			this.App.MainForm.SingleView.LoadSheets();

			if (this.ProcessingFinishedEvent != null)
			{
				this.ProcessingFinishedEvent();
			}
		}
	}
}
