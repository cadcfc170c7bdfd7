/*
 * Holds the state of one add-in session and the helpers that talk to the host. Startup needs AddIn
 * set first: it builds Messaging and Settings, then asks the host for paths, version and a startup
 * command through SendMessage. A "?DIALOG" command shows the dialog and stops; any other command
 * gets a fresh dated temp folder and is handed to Messaging.RunMessage. Log writes open, append
 * and close the file each time. The seed-file helpers find a seed from MS_DESIGNSEED and
 * MS_SEEDFILES and copy it into the temp folder.
 */
using System;
using Bentley.MicroStation;
using System.IO;
using BRIVABEX.Helpers;

namespace APP
{
	/*--------------------------------------------------------------------
	| Class: Application
	---------------------------------------------------------------------*/
	internal class Application
	{
		/*--------------------------------------------------------------------
		| Invocation and MicroStation environment varaibles
		---------------------------------------------------------------------*/
		internal string ApplicationName = "RefTools";

		/// <summary>
		/// AddIn must be assigned before Startup, which reads AddIn.MessagingHandle from it.
		/// </summary>
		internal AddInMain AddIn;
		/// <summary>
		/// Until Messaging is created in Startup, SendMessage returns "" and PostMessage does
		/// nothing, so every host query made earlier yields an empty string.
		/// </summary>
		internal APP.ApplicationMessages Messaging;
		internal APP.ApplicationSettings Settings;

		/// <summary>
		/// Both paths are filled in by Startup from host replies.
		/// </summary>
		internal string MdlFullPath = "";
		internal string DllFullPath = "";

		internal APP.Methods.Process Process;
		internal APP.Dialogs.RefTools.RefTools RefToolsDialog;

		/// <summary>
		/// Startup compares this with "?DIALOG"; any other value is joined with StartupParameter
		/// and run as a message.
		/// </summary>
		internal string StartupCommand = "";
		internal string StartupParameter = "";

		internal string VersionNumber = "";
		internal string VersionString = "";
		internal string SavedDgnFullPath = "";

		internal bool CompareAsFilename = false;
		internal string CompareValue = "";

		/// <summary>
		/// Ends with a directory separator, because GetUniqueFolderPath appends one, so file names
		/// are concatenated onto it directly. It stays "" on the dialog startup path, which skips
		/// InitializeTempFolder.
		/// </summary>
		internal string TempFolderPath = "";
		internal string HostTempFolderPath = "";
		internal string CMBatchTempFolderPath = "";
		internal string LogFilePath = "";

		/// <summary>
		/// Null whenever no log is open; WriteToLog closes the writer and resets this to null after
		/// every entry.
		/// </summary>
		internal StreamWriter LogFileWriter = null;

		internal string MicroStationVersion = "";

		/// <summary>
		/// AssemblyFolderPath is used without a trailing separator, since GetBatchProcessorPath
		/// appends "\\cm.batch.exe" to it.
		/// </summary>
		internal string AssemblyLocation = "";
		internal string AssemblyFolderPath = "";

		/// <summary>
		/// Set by CreateTemporaryDesignFile even when that method returns false.
		/// </summary>
		internal string TempDgnFilePath = "";
		internal string SeedDgnFilePath = "";

		internal APP.Documents.ProcessingInstructions.Document process_document = null;
		internal APP.Documents.DesignFilesReport.Document reportdoc = null;

		/*--------------------------------------------------------------------
		| ~Application
		---------------------------------------------------------------------*/
		internal Application ()
		{
			// do nothing
		} // end of Application() -------------------------------------------

		/*--------------------------------------------------------------------
		| ~UnloadMdlApp
		---------------------------------------------------------------------*/
		internal void UnloadMdlApp ()
		{
		// try to make this thing quit on a Close menu
			try
			{
				// Errors from sending the keyin are swallowed, so this returns quietly if the host
				// queue is unavailable.
				AddInMain.ComApp.CadInputQueue.SendKeyin ("MDL UNLOAD REFTOOLS");
			}
			catch
			{
			}
		} // end of UnloadMdlApp() -------------------------------------------


		/*--------------------------------------------------------------------
		| ExitInstance
		---------------------------------------------------------------------*/
		internal void ExitInstance ()
		{
			// try to make this thing quit on a Close menu
			if (this.RefToolsDialog != null)
			{
				// The flag is set before Close so it is already true when the close runs. The
				// reference is then cleared, so a second ExitInstance skips this block.
				this.RefToolsDialog.AllowToClose = true;
				this.RefToolsDialog.Close();
				this.RefToolsDialog = null;
			}

			try
			{
				// UnloadAllowed is raised before the unload keyin is queued, so it is true by the
				// time the host acts on the unload.
				this.AddIn.UnloadAllowed = true;
				AddInMain.ComApp.CadInputQueue.SendKeyin ("MDL UNLOAD REFTOOLS.NET");
			}
			catch
			{
			}
		} // end of ExitInstance() -------------------------------------------


		/*--------------------------------------------------------------------
		| Startup
		---------------------------------------------------------------------*/
		internal void Startup()
		{
			// Messaging has to exist before any SendMessage call below, or those calls all return
			// "".
			this.Messaging = new ApplicationMessages (this, this.AddIn.MessagingHandle);
			this.Settings = new ApplicationSettings (this);
			this.Settings.LoadSettingsDocument();

			// get the full path to the mdl program
			this.MdlFullPath = this.SendMessage ("GetMdlFullPath");
			this.DllFullPath = this.SendMessage ("GetDllFullPath");

			// get some info from the host application
			this.MicroStationVersion = this.SendMessage ("GetMicroStationVersion");

			this.Process = new APP.Methods.Process (this);

			this.StartupCommand = SendMessage ("GetStartupCommand");
			this.StartupParameter = SendMessage ("GetStartupParameter");

			// if the Startup Command is a "?DIALOG" then
			//   start the dialog class
			if (this.StartupCommand == "?DIALOG")
			{
				// The form is shown far off-screen at (-1000, -1000) so it has a window handle.
				// That handle, as a decimal number, is passed to the host in SetAppWindowOwned,
				// and only then is the form moved to (160, 100).
				this.RefToolsDialog = new Dialogs.RefTools.RefTools(this);

				this.RefToolsDialog.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
				this.RefToolsDialog.SetDesktopLocation (-1000, -1000);
				this.RefToolsDialog.Show();

				SendMessage("SetAppWindowOwned:" + this.RefToolsDialog.Handle.ToString());
				this.RefToolsDialog.SetDesktopLocation (160, 100);

				// The dialog path returns without creating a temp folder or log path.
				return;
			}

			// else do the operation specified by the "StartupParameter"

			// initialize temp folder
			this.InitializeTempFolder ();

			// For example, command "X" with parameter "Y" is run as "X:Y".
			Messaging.RunMessage (this.StartupCommand + ":" + this.StartupParameter);
		}


		/*--------------------------------------------------------------------
		| OpenDesignFile
		---------------------------------------------------------------------*/
		internal bool OpenDesignFile (string filepath, bool read_only)
		{
		// make sure the design file passed in is a real design file
			string is_design_file = this.SendMessage ("IsDesignFile:" + filepath);
			// Only the exact reply "True" is accepted. A missing Messaging gives "", which also
			// rejects the file.
			if (is_design_file != "True")
				return false;

			// save a copy of the level filter - if it has a value then we have to turn
			//  it off while we call AddIn.ComApp.OpenDesignFile()
			string level_filter = this.SendMessage ("ExpandConfigValue:PELTELIN_LEVELFILTER");
			// The filter value is zeroed only for the duration of the open. Because the open's
			// exceptions are swallowed, the restore below always runs.
			this.SendMessage ("SetConfigValue:PELTELIN_LEVELFILTER=0");

			Bentley.Interop.MicroStationDGN.DesignFile target_design_file = null;
			try
			{
				// Any exception leaves target_design_file null, which makes the method return
				// false.
				target_design_file = AddInMain.ComApp.OpenDesignFile (filepath, read_only, Bentley.Interop.MicroStationDGN.MsdV7Action.msdV7ActionWorkmode);
			}
			catch
			{
			}

			// reset the level filter
			this.SendMessage ("SetConfigValue:PELTELIN_LEVELFILTER=" + level_filter);

			if (target_design_file != null)
				return true;

			return false;
		}

		/*--------------------------------------------------------------------
		| InitializeTempFolder
		---------------------------------------------------------------------*/
		internal void InitializeTempFolder ()
		{
		// get the host temp folder
			this.HostTempFolderPath = this.SendMessage ("ExpandConfigValue:PELTELIN_REFTOOLS_TEMP_DIR");
		// get the CMBatch folder
			this.CMBatchTempFolderPath = this.SendMessage ("ExpandConfigValue:CMBATCH_TEMP_DIR");

		// in the user profile's LocalApplicatioData area
		// 	 to create a PELTELIN2010\RefTools\Temp\ folder
			string temp_root = System.Environment.GetFolderPath (Environment.SpecialFolder.LocalApplicationData);
			// The temp root sits under the user's local application data folder.
			temp_root = temp_root + "\\PELTELIN2010\\RefTools\\Temp\\";

			// The prefix is a four-digit year, two-digit month and two-digit day, separated by
			// dots.
			string yyyymmdd = System.DateTime.Now.ToString ("yyyy.MM.dd");

			// Deletion runs before creation. Every subfolder whose name does not start with
			// today's prefix is removed, so folders from earlier runs on the same day are kept. If
			// the root is missing, it is created instead.
			this.DeleteTempSubFolders (temp_root, yyyymmdd, true);
			this.CreateTempFolderPath (temp_root, yyyymmdd, true);
			// tell VBA whats up
			this.SendMessage ("SetTempFolderPath:" + this.TempFolderPath);

		// set teh logfile and tell VBA whats up
			this.LogFilePath = this.TempFolderPath + "RefToolsLog.txt";
			// The host is told both paths so it can use the same folder and log.
			this.SendMessage ("SetLogFilePath:" + this.LogFilePath);
		} // end of InitializeTempFolder() -----------------------------------

		/*--------------------------------------------------------------------
		| CreateTempFolderPath
		---------------------------------------------------------------------*/
		private void CreateTempFolderPath (string temp_root, string yyyymmdd, bool show_messages)
		{
			// On failure, a message box is shown if requested and an exception is thrown. That
			// exception stops Startup before RunMessage.
			try
			{
			// try to create the temp folder_path
				this.TempFolderPath = GetUniqueFolderPath (temp_root, yyyymmdd);
				System.IO.Directory.CreateDirectory (this.TempFolderPath);

				return; // end of successful try
			}
			catch
			{
				if (show_messages)
				{
					string msg = "RefTools was unable to create the temp folder.  You may have a Windows permissions issue.    ";
					msg += "\n";
					msg += "Temp Folder:\n";
					msg = msg + this.TempFolderPath + "     \n\n";
					System.Windows.Forms.MessageBox.Show (msg, "RefTools - Unable to initialize temp folder");
				}
				throw new Exception ("Unable to initialize temp folder: \n" + this.TempFolderPath);
			}
		} // end of CreateTempFolderPath() -----------------------------------

		/*--------------------------------------------------------------------
		| DeleteTempSubFolders
		---------------------------------------------------------------------*/
		private void DeleteTempSubFolders (string temp_root, string yyyymmdd, bool show_messages)
		{
			System.IO.DirectoryInfo info = new System.IO.DirectoryInfo (temp_root);
			if (info.Exists)
			{
				// Each folder's deletion is attempted separately; one that fails, for example
				// because it is in use, is left in place and the loop continues.
				System.IO.DirectoryInfo[] folder_array = info.GetDirectories();
				foreach (System.IO.DirectoryInfo test_info in folder_array)
				{
					try
					{
						if (!test_info.Name.StartsWith (yyyymmdd))
							System.IO.Directory.Delete (test_info.FullName, true);
					}
					catch
					{}
				}
			}
			else // if the Reftools temp folder does not exist then create it
			try
			{
				info.Create ();
			}
			catch (System.Exception ex)
			{
				if (show_messages)
				{
					string msg = "";
					msg += "RefTools was unable to create the temp folder.  ";
					msg += "You may have a Windows permissions issue.  ";
					msg += "Temp Folder:\n";
					msg = msg + temp_root + "     \n\n";
					msg = msg + "Exception: " + ex.Message;

					System.Windows.Forms.MessageBox.Show (msg, "RefTools - Unable to initialize temp folder");
				}
				throw new Exception ("Unable to initialize temp folder: \n" + this.TempFolderPath);
			}
		} // end of DeleteTempSubFolders() ----------------------------------

		/*--------------------------------------------------------------------
		| GetUniqueFolderPath
		---------------------------------------------------------------------*/
		private string GetUniqueFolderPath (string parent_folder_path, string root_file_name)
		{
		  // Each candidate is root + prefix + ".HHmmss.fff" + separator, such as
		  // "<prefix>.142530.123\". The time is read again on each pass, so a retry only gives a
		  // new name once the clock moves. After 1001 failed tries, the last existing path is
		  // returned, and CreateDirectory accepts an existing folder.
		  int calc_count = 0;
		  string path;
		  do
		  {
			  path = parent_folder_path + root_file_name;
			  path += System.DateTime.Now.ToString (".HHmmss.fff") + System.IO.Path.DirectorySeparatorChar;
		    if (!System.IO.Directory.Exists (path))
		      return path;
		    calc_count ++;
		  } while (calc_count <= 1000);

		  return path;
		} // end of GetUniqueFolderPath() --------------------------------

		/*--------------------------------------------------------------------
		| SetSeedDgnFilePath
		---------------------------------------------------------------------*/
		internal bool SetSeedDgnFilePath ()
		{
			// Cleared first so that a false result always leaves the path empty.
			this.SeedDgnFilePath = "";

			string name = this.SendMessage ("ExpandConfigValue:MS_DESIGNSEED");
			string folder = this.SendMessage ("ExpandConfigValue:MS_SEEDFILES");
		// the path separator for msdir must always be M$'s given they work
		//  in all environments
			name = name.Replace ("/", "\\");
			folder = folder.Replace ("/", "\\");

			string full_path = "";
			bool file_exists = false;
			// A seed name that already contains a backslash is taken as a full path, and
			// MS_SEEDFILES is ignored.
			if (name.IndexOf ("\\")>=0)
			{
				full_path = name;
				file_exists = System.IO.File.Exists (full_path);
				if (file_exists)
				{
					this.SeedDgnFilePath = full_path;
					return true;	
				}
				return false;
			}

			// check MS_SEEDFILES for multiple folders
			if (folder.IndexOf (";")<0)
			{
				full_path = folder;
				if (!full_path.EndsWith ("\\"))
					full_path += "\\";
				full_path += name;

				file_exists = System.IO.File.Exists (full_path);
				if (file_exists)
				{
					this.SeedDgnFilePath = full_path;
					return true;	
				}
				return false;
			}

			// check multiple folders
			string[] folders = folder.Split (new char[] {';'});
			file_exists = false;
			foreach (string folder2 in folders)
			{
				full_path = folder2;
				if (!full_path.EndsWith ("\\"))
					full_path += "\\";
				full_path += name;
				
				if (System.IO.File.Exists (full_path))
				{
					file_exists = true;
					break;
				}
			} // end foreach

			if (file_exists)
			{
				this.SeedDgnFilePath = full_path;
				return true;	
			}
			return false;
		}

		/*--------------------------------------------------------------------
		| CreateTemporaryDesignFile
		---------------------------------------------------------------------*/
		internal bool CreateTemporaryDesignFile ()
		{
			// This uses a different file name than OpenTemporaryDesignFile.
			this.TempDgnFilePath = this.TempFolderPath + "RefTools.temp.dgn";
			if (!this.SetSeedDgnFilePath ()) return false;

			try
			{
				// Overwrite is true, so an earlier copy in the temp folder is replaced.
				File.Copy (this.SeedDgnFilePath, this.TempDgnFilePath, true);
			}
			catch
			{
				return false;
			}

			return true;
		}

		/*--------------------------------------------------------------------
		| OpenLogFile
		---------------------------------------------------------------------*/
		public void OpenLogFile ()
		{
			try
			{	
				// An open writer is reused; a new one appends to any existing log file.
				if (this.LogFileWriter!=null) return;
				LogFileWriter = new StreamWriter (this.LogFilePath, true);
			}
			catch
			{	// nothing to do here
			}
		} // end of OpenLogFile() ----------------------------------------

		/*--------------------------------------------------------------------
		| WriteToLog
		---------------------------------------------------------------------*/
		public void WriteToLog (string log_entry)
		{
			try
			{	
				// If the log cannot be opened, LogFileWriter stays null and the Write throws. That
				// exception is caught, so the entry is lost silently.
				this.OpenLogFile ();
				this.LogFileWriter.Write (log_entry+"\r\n");
			}
			catch
			{	// nothing to do here
			}

			// Closing after every entry flushes it to disk immediately, at the cost of reopening
			// the file on each call.
			this.CloseLogFile ();
		}

		/*--------------------------------------------------------------------
		| CloseLogFile
		---------------------------------------------------------------------*/
		public void CloseLogFile ()
		{
			try
			{	
				if (this.LogFileWriter==null) return;

				this.LogFileWriter.Close ();
			}
			catch
			{	// nothing to do here
			}
			// Reset even when Close threw, so the next OpenLogFile creates a new writer.
			this.LogFileWriter = null;
		} // end of CloseLogFile() ----------------------------------------

		/*--------------------------------------------------------------------
		| OpenTemporaryDesignFile
		---------------------------------------------------------------------*/
		public void OpenTemporaryDesignFile ()
		{
		// open an empty seed file, called [temp_folder]\RefToolsTemp.dgn
			string temp_design_file_path = this.TempFolderPath + "RefToolsTemp.dgn";

			string seed_design_file = this.SendMessage ("ExpandConfigValue:MS_DESIGNSEED");
			string default_seed_folder = this.SendMessage ("ExpandConfigValue:MS_SEEDFILES");

			// The seed lookup is delegated to FileSystemHelper.FindFile; a null result means no
			// seed was found.
			FileInfo file_info = FileSystemHelper.FindFile (default_seed_folder, seed_design_file);
			if (file_info==null)
			{
				string message = "Unable to find a seed file using MS_SEEDFILES and MS_DESIGNSEED.\n\n";
				message += "These variables must be defined to locate a seed design file before running this operation.";
				System.Windows.Forms.MessageBox.Show (message);
				// These exceptions carry an empty message, because the user has already seen the
				// message box.
				throw new System.Exception ("");
			}
			try
			{
				System.IO.File.Copy (file_info.FullName, temp_design_file_path, true);
			}
			catch
			{
				string message = "Unable to create temp design file " + temp_design_file_path + ".\n\n";
				message = message + "from seed file " + file_info.FullName + ".";
				System.Windows.Forms.MessageBox.Show (message);
				throw new System.Exception ("");
			}

			// open [temp_folder]\RefToolsTemp.dgn
			if (this.SendMessage ("OpenMicroStationDesignFile:" + temp_design_file_path) == "false")
			{
				string message = "Unable to open temp design file " + temp_design_file_path;
				System.Windows.Forms.MessageBox.Show (message);
				throw new System.Exception ("");
			}
		} // end of OpenTemporaryDesignFile() ----------------------------------------


		/*--------------------------------------------------------------------
		| SendMessage
		---------------------------------------------------------------------*/
		internal string SendMessage (string message)
		{
			if (this.Messaging == null) return "";

			// Returns the host's reply as a string; callers compare it against literal values such
			// as "True" or "false".
			return Messaging.Messenger.SendMessage (message);
		}

		/*--------------------------------------------------------------------
		| PostMessage
		---------------------------------------------------------------------*/
		internal void PostMessage (string message)
		{
			if (this.Messaging == null) return;

			Messaging.Messenger.PostMessage (message);
		}


		/*--------------------------------------------------------------------
		| GetBatchProcessorPath
		---------------------------------------------------------------------*/
		internal string GetBatchProcessorPath ()
		{
			// Throws instead of returning an empty path when the batch executable is absent.
			string path = this.AssemblyFolderPath + "\\cm.batch.exe";
			if (!System.IO.File.Exists (path))
			{
				throw new Exception ("BRIVABEX.Batch not found from assembly folder.\n\nFile not found: " + path);
			}
			return path;	
		} // end of GetBatchProcessorPath() ------------------------------

		/*--------------------------------------------------------------------
		| GetMicroStationExePath
		---------------------------------------------------------------------*/
		internal string GetMicroStationExePath ()
		{
            string path = this.SendMessage("ExpandConfigValue:MSDIR");

            // MSDIR may end with either slash; a backslash is added only when neither is present.
            if (!path.EndsWith("/") &&
                !path.EndsWith("\\"))
                path += "\\";

            // Check for ustation.exe
            string ustation_path = path + "ustation.exe";
            // ustation.exe is checked before PowerGEOPAK.exe, and the error message names only the
            // ustation.exe path.
            if (System.IO.File.Exists(ustation_path))
                return ustation_path;

            // Check for PowerGEOPAK.exe
            string temp_path = path + "PowerGEOPAK.exe";
            if (System.IO.File.Exists(temp_path))
                return temp_path;

            throw new Exception("MicroStation not found from MSDIR.\n\nFile not found: " + ustation_path);
		} // end of GetMicroStationExePath() ------------------------------

	} // end of class Application -------------------------------------------
} // end of namespace APP -----------------------------------------------------
