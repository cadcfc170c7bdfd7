/*
 * Builds a sheet-index job, runs it in a second MicroStation executable and waits for that process
 * to exit. StartAndWait stores its arguments and saves the path of the open design file. It opens
 * a blank temporary design file and minimizes MicroStation. It then builds a switch string and
 * fills two embedded XML templates, batch settings and batch process, which it writes to the temp
 * folder before starting the executable. After the exit it reloads the log, restores MicroStation
 * and the saved design file. ProcessingFinished then loads the new index into App.Index and the
 * main form and raises ProcessingFinishedEvent. Early failures show a message box and return;
 * later failures throw.
 */
using System;
using System.IO;
using Bentley.MicroStation;
using System.Windows.Forms;
using System.Xml;
using System.Diagnostics;
using System.Resources;
using BRIVABEX.Delegates;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods
{
    /// <summary>
    /// The fields keep the arguments of the last StartAndWait call, because ProcessingFinished
    /// reads IndexFullPath and IndexType after the batch process has exited.
    /// </summary>
    internal class LaunchProcess
    {
        internal Application App;
        internal _LaunchProcess.CreateIndex CreateIndex;
        internal _LaunchProcess.Renumbering Renumbering;
        internal _LaunchProcess.Revisions    Revisions;

        internal int     FailCount;
        internal bool    RunReadOnly;
        internal string  Command;
        internal string  IndexType;
        internal string  IndexFullPath;
        internal string  DgnFullPath;
        /// <summary>
        /// Path of the design file that was open before the run. It is reopened after the batch
        /// exits, and before throwing when the user name or the index folder cannot be found.
        /// </summary>
        internal string  SavedDgnFilePath="";

        /// <summary>
        /// Raised only as the last step of ProcessingFinished, after the index loaded; an earlier
        /// return or exception means it is not raised.
        /// </summary>
        internal event ProcessingFinishedDelegate ProcessingFinishedEvent;


        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="app"></param>
        internal LaunchProcess(Application app)
        {
            this.App = app;
            this.CreateIndex = new Methods._LaunchProcess.CreateIndex(app);
            this.Renumbering = new Methods._LaunchProcess.Renumbering(app);
            this.Revisions   = new Methods._LaunchProcess.Revisions(app);
        }

        
        /// <summary>
        /// Blocks the calling thread for the whole batch run. Preconditions: _USTN_USERNAME must
        /// expand to a non-empty value, and index_fullpath must resolve to a folder, or it throws.
        /// </summary>
        internal void StartAndWait(

                    bool   run_readonly,
                    string command,
                    string index_type,
                    string index_fullpath,
                    string dgn_fullpath
            )
        {
            //Wrapper
            //
            this.RunReadOnly    = run_readonly;
            // Stored before anything else so ProcessingFinished can use them once the external
            // process is done.
            this.Command        = command;
            this.IndexType      = index_type;
            this.IndexFullPath  = index_fullpath;
            this.DgnFullPath    = dgn_fullpath;

            
 
            // Save current dgn design file path
            // 
            SavedDgnFilePath = App.SendMessage("GetCurrentDesignFilePath");

            // Open blank .dgn design file. 
            //
            if (!App.CreateTemporaryDesignFile(null))
            {
                // The method returns here without throwing; no design file has been switched yet,
                // so only the message is shown.
                MessageBox.Show("Unable to create temporary design file.\n\n" +
                                App.TempDgnFilePath);
                return;
            }
            // After this the user's design file is no longer active, which is why the later exits
            // reopen SavedDgnFilePath.
            if (!App.OpenDesignFile(App.TempDgnFilePath, true))
            {
                MessageBox.Show("Unable to open temporary design file: \n" + 
                                App.TempDgnFilePath);
                return;
            }

            
            // Prepare for batch run..
            //
            XmlDocument xml_batchsettings = null;
            string      sxml_batchsettings = "";

            XmlDocument xml_batchprocess  = null;
            string      sxml_batchprocess = "";
            // Collects the message text of any exception that is thrown again below.
            string      process_report = "";

            string      batch_settings_path = "";
            string      batch_process_path = "";

            string xpath = "";


            // Blank out PFC Preview
            //
            App.MainForm.SingleView.ClearAll();


             // Minimize Microstation
            //
            App.SendMessage("MinimizeMicroStation");

            // Add operational XML log entry
            //
            XmlNode xml_log = App.AppendLogEntryNode("LaunchProcess.StartAndWait");


            // Paths are built by plain concatenation, so AssemblyFolderPath must end with a
            // separator; for example "X:\bin\" gives "X:\bin\SheetInfo.ma".
            string exe_path       = App.GetMicroStationExePath();
            string assembly_folder= App.AssemblyFolderPath;
            string batch_log      = assembly_folder + "BRIVABEX.Batch.ma";
            string sheetinfo_log  = assembly_folder + "SheetInfo.ma";
            string fdotconfig_ma  = assembly_folder + "PeltelinConfig.ma";

            // TempFolderPath is joined the same way. This file is written below, and its path is
            // passed to the batch in the CMBATCH_CMD switch.
            batch_settings_path     = App.TempFolderPath + "SheetInfo_BatchSettings.xml";

            
            //Allow default for clients with OLECNTR.OCX issues...
            //
            string startup_command = "MDL UNLOAD OLECNTR";
            
            // Make the PeltelinConfig.ma release configuration settings static variables available
            // until this operation is complete.  Also, pass the path to the active index
            // file if one is active.
            //
            startup_command   +=         ";MDL LOAD \"" + fdotconfig_ma  + "\" \"" + IndexFullPath + "\"";
            // startup_command ends up as three semicolon-separated commands: the unload, the
            // config load with the index path as its argument, and the SheetInfo load with
            // ?CMBATCH-STARTUP.
            startup_command   +=         ";MDL LOAD \"" + sheetinfo_log  + "\" ?CMBATCH-STARTUP";


            // Set up process, finish commands.
            //
            // Note process command should be, in general, the same
            // as STARTUP command...but within the main batch process
            // MDA @ Process(...) routine.
            //
            string process_command = "MDL LOAD \"" + sheetinfo_log + "\" ?CMBATCH-PROCESS";
            // The process and finish commands differ from the last startup command only in their
            // keyword. They fill the ProcessCommand and FinishCommand nodes of the settings XML.
            string finish_command = "MDL LOAD \"" + sheetinfo_log + "\" ?CMBATCH-FINISH";




            //-----------------------------
            // Fetch additional needed info:
            // 
            //
            string username = App.SendMessage("ExpandConfigValue:_USTN_USERNAME");
            // An empty user name is fatal. MicroStation is restored and the saved file reopened
            // before the throw, so the caller gets the exception with the session back on its
            // file.
            if (username.Length>0)
            {
                // For example, " abc " becomes "ABC" before it goes into the switch string.
                username = username.Trim().ToUpper();
            }
            else
            {
                App.SendMessage("RestoreMicroStation");
                App.OpenDesignFile(SavedDgnFilePath, false);
                throw new System.Exception("_USTN_USERNAME not defined.");
            }


            // Unlike the user name, an empty _USTN_USER is allowed; its switch is simply left out
            // below.
            string microstation_user = App.SendMessage("ExpandConfigValue:_USTN_USER");

            if (microstation_user.Length > 0)
            {
                microstation_user = microstation_user.Trim().ToUpper();
            }
            
            //21.0.74-2
            //
            App.AppendLogEntry(xml_log, "Retrieved path and user settings.");

            // Determine index folder folder path
            //
            string folder_path="";

            // FileInfo throws on an empty or malformed path, and Directory is null for a root
            // path; the catch turns any of these into "", so one length check covers them all. For
            // example, "D:\Proj\index.xml" gives "D:\Proj".
            try
            {
                FileInfo fileInfo  = new FileInfo(IndexFullPath);
                         folder_path= fileInfo.Directory.FullName;
            }
            catch(Exception)
            {
                folder_path="";
            }
            if (folder_path.Length<=0)
            {
                process_report = "Unable to determine directory for index file path:\n" + IndexFullPath;
                App.SendMessage("RestoreMicroStation");
                App.OpenDesignFile(SavedDgnFilePath, false);
                throw new System.Exception(process_report);
            }

            // These exclusion lists go unchanged into the settings XML below.
            string ignore_files   = App.Settings.GetIndexingIgnoreFiles();
            string ignore_folders = App.Settings.GetIndexingIgnoreFolders();


            //21.0.76-6
            //
            App.AppendLogEntry(xml_log, "Create batch settings document...");

            // Create batch settings.
            //
            string batch_parameters = "";
            // This try guards only string concatenation; any failure is rethrown with a fixed
            // message prefix.
            try
            {
                // Process option...
                //
                if (RunReadOnly)
                {
                    // Only this switch is unquoted. Every switch ends with a space, so with
                    // read-only on, user "DOM\ABC" and user name "XY", the string starts: -r
                    // "-ws_USTN_USER=DOM/ABC" "-wuXY" .
                    batch_parameters = "-r ";
                }


                //30.0.36-2
                //
                //V12.0.118-25
                //
                // Pass the active user we found.
                //
                if (microstation_user.Length > 0)
                {
                    // Backslashes become forward slashes before quoting; for example "DOM\ABC"
                    // becomes "DOM/ABC".
                    microstation_user = microstation_user.Replace('\\', '/');
                    batch_parameters += "\"-ws_USTN_USER=" + microstation_user + "\" ";
                }


                //------------
                // Microstation prog id.
                batch_parameters += "\"-wu" + username + "\" ";

                //------------
                // Startup vba. Used for v8i. This map is turned off 
                // in the PeltelinConfig module after successful loading.
                //
                batch_parameters  += "\"-wa" + batch_log + "\" ";

                //------------
                // MDL Command to run...
                //
                batch_parameters += "\"-wsCMBATCH_CMD=|Batch=" + batch_settings_path + "\" ";

                //------------
                // Design file path to passed to Batch MDA for opening.  
                // Note. Batch Macro must decide whether to open after a normal copy operation, etc.
                //
                batch_parameters += "\"-wsCMBATCH_DGN=" + App.TempDgnFilePath + "\" ";

                //------------
                // Temp folder path.
                //
                batch_parameters += "\"-wsPELTELIN_SHEETINFO_TEMP_DIR=" + App.TempFolderPath + "\" ";

                //-----------
                // Localization options...
                //
                batch_parameters += "\"-wsPELTELIN_OVERVU=0\" ";
                // Both localization values are fixed at 0 for every run.
                batch_parameters += "\"-wsPELTELIN_LEVELFILTER=0\" ";

                //--------
                // DRAVAVEL_36_1-2.1
                // Console mode for Microstation.
                //
                batch_parameters += "\"-ws_CONSOLEAPP=1\" ";
            }
            catch (System.Exception batch_list_exception)
            {
                // The caught message is appended after a blank line; this throw happens before any
                // design file is restored.
                process_report  = "Unable to create batch settings parameters.";
                process_report += "\n\n";
                process_report += batch_list_exception.Message;
                throw new System.Exception(process_report);
            }
            


            // Load batch settings XML
            //
            try
            {
                xml_batchsettings = new XmlDocument();
                
                // The template is read by its resource name; appending to "" leaves exactly the
                // resource text, which LoadXml parses before each node is set by XPath.
                sxml_batchsettings += AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.BatchSettings.xml");
                xml_batchsettings.LoadXml(sxml_batchsettings);

                //---------
                //MicroStation filepath
                //
                xpath  = "/BatchSettingsDocument/MicroStation/FilePath";
                // The executable path written here is the same one the process is started with
                // below.
                XmlHelper.SetInnerText(xml_batchsettings,xpath,exe_path);

                //---------
                //MicroStation user switches.  Read only.
                //
                xpath = "/BatchSettingsDocument/MicroStation/Parameters";
                XmlHelper.SetInnerText(xml_batchsettings, xpath, batch_parameters);

                //---------
                //Source design file list...
                //
                xpath = "/BatchSettingsDocument/DesignFiles/ListFile";
                // ListFile is set empty, while Folder gets the index file's own folder.
                XmlHelper.SetInnerText(xml_batchsettings, xpath, "");

                //----------
                //Source design folder path
                //
                xpath = "/BatchSettingsDocument/DesignFiles/Folder";
                XmlHelper.SetInnerText(xml_batchsettings, xpath, folder_path);

                //----------
                //Excluded file skip list.
                //
                xpath = "/BatchSettingsDocument/DesignFiles/ExcludeFiles";
                XmlHelper.SetInnerText(xml_batchsettings, xpath, ignore_files);

                //----------
                //Excluded folder skip list.
                //
                xpath = "/BatchSettingsDocument/DesignFiles/ExcludeFolders";
                XmlHelper.SetInnerText(xml_batchsettings, xpath, ignore_folders);


                //----------
                //Operation_startup command
                //
                xpath = "/BatchSettingsDocument/Operations/StartupCommand";
                // The three command strings built above fill the Operations nodes in startup,
                // process, finish order.
                XmlHelper.SetInnerText(xml_batchsettings, xpath, startup_command);

                //----------
                //Operation_process command
                //
                xpath = "/BatchSettingsDocument/Operations/ProcessCommand";
                XmlHelper.SetInnerText(xml_batchsettings, xpath, process_command);

                //----------
                //Operation_finish command
                //
                xpath = "/BatchSettingsDocument/Operations/FinishCommand";
                XmlHelper.SetInnerText(xml_batchsettings, xpath, finish_command);

                // Save as temp settings...
                //
                xml_batchsettings.Save(batch_settings_path);
            }
            catch(System.Exception batch_process_exception)
            {
                // One message covers both a failed template load and a failed node update.
                process_report  = "Unable to load batch settings document.";
                process_report += "\n\n";
                process_report += batch_process_exception.Message;
                throw new System.Exception(process_report);
            }
           
            //21.0.76-6 
            //      
            App.AppendLogEntry(xml_log, "Batch settings document created.", batch_settings_path);

            //21.0.76-7
            //
            App.AppendLogEntry(xml_log, "Create batch process document...");

            // Load batch process xml
            //
            try
            {
                xml_batchprocess = new XmlDocument();

                sxml_batchprocess += AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.BatchProcess.xml");
                xml_batchprocess.LoadXml(sxml_batchprocess);

                //------------
                //Execution command
                //
                xpath  = "/BatchProcessDocument/Command";
                // The process document carries the command plus three parameters, in this order:
                // index type, index path, design path.
                XmlHelper.SetInnerText(xml_batchprocess,xpath,Command);

                // Param1 
                xpath = "/BatchProcessDocument/Parameter1";
                XmlHelper.SetInnerText(xml_batchprocess, xpath, IndexType);

                // Param2
                xpath = "/BatchProcessDocument/Parameter2";
                XmlHelper.SetInnerText(xml_batchprocess, xpath, IndexFullPath);

                // Param3
                xpath = "/BatchProcessDocument/Parameter3";
                XmlHelper.SetInnerText(xml_batchprocess, xpath, DgnFullPath);

                // Written next to the settings file under a fixed name; this method only logs its
                // path.
                batch_process_path  = App.TempFolderPath + "SheetInfo_BatchProcess.xml";
                xml_batchprocess.Save(batch_process_path);
            }
            catch(System.Exception batch_process_exception)
            {
                process_report  = "Unable to load batch process document.";
                process_report += "\n\n";
                process_report += batch_process_exception.Message;
                throw new System.Exception(process_report);
            }

            //21.0.76-7
            //
            App.AppendLogEntry(xml_log, "Batch process document created.", batch_process_path);

            //21.0.74-2
            //
            App.AppendLogEntry(xml_log, "Open temporary design file and minimize MicroStation...");

            // Run config file through batch process..
            //  
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            // Only the executable path and the switch string are given to the process; everything
            // else reaches it through the environment switches and the saved XML files.
            p.EnableRaisingEvents = false;
            p.StartInfo.FileName  = exe_path;
            p.StartInfo.Arguments = batch_parameters;
            
            p.Start();
            // Waits with no timeout. The exit code is not read, so success is judged later only by
            // whether the index file exists.
            p.WaitForExit();


            // Load batch call log due to run above.
            //
            try
            {
                // From config
                //
                if (File.Exists(App.LoggingDocFullPath))    App.LoggingDoc.Load(App.LoggingDocFullPath);
            }
            catch
            {
            }
          
            // Add operational XML log entry
            //
            xml_log = App.AppendLogEntryNode("LaunchProcess.StartAndWait",true);


            // Restore Microstation
            //
            //21.0.74-2
            //
            App.AppendLogEntry(xml_log, "Restore MicroStation and return to original design file.",SavedDgnFilePath);
            // Before this, the log document was reloaded from disk with any error ignored, so
            // entries written during the batch run come before the new entry node.
            App.SendMessage("RestoreMicroStation");

            

            // Restore original design file.
            //
            if (!App.OpenDesignFile(SavedDgnFilePath, false))
            {
                // This returns without calling ProcessingFinished, so the index is not loaded and
                // no event is raised.
                MessageBox.Show("Unable to open original design file: \n" +
                                SavedDgnFilePath);
                return;
            }

            // Execute finish commands.
            //
            ProcessingFinished();

        }

        

        /// <summary>
        ///  Do final post processing
        /// </summary>
        private void ProcessingFinished()
        {
            // This makes the form come to the front (but stay at the back of other applications' windows)
            // Then back to front...
            //
            App.MainForm.TopMost = true;
            // Turning TopMost on and then off brings the form to the front without leaving it
            // above other windows.
            App.MainForm.TopMost = false;
            // The window handle goes into the focus message as a decimal string.
            App.SendMessage("SetFocus:" + App.MainForm.Handle.ToString()); 



            //Determine if index wsa created properly.
            //
            if (!File.Exists(IndexFullPath))
            {
                // The index file's existence is the only success check for the batch run.
                App.ShowMessageBox(
                         "\nError occurred.  Index file wasn't created.");
                return;
            }


            // Select the new tab and reload the navigator
            App.Index.IndexFullPath = this.IndexFullPath;
            // A new document replaces any earlier one; Load throws on invalid XML, and that
            // exception leaves StartAndWait after MicroStation is already restored.
            App.Index.IndexXmlDoc   = new System.Xml.XmlDocument();
            App.Index.IndexXmlDoc.Load(this.IndexFullPath);
            App.Index.IndexType     = IndexType;
            // The navigator is reloaded from the path, and tab 0 is selected to show it.
            App.MainForm.LoadNavigatorIndex(IndexFullPath);
            App.MainForm.tabControl1.SelectedIndex = 0;
            App.MainForm.Refresh();
            App.MainForm.Focus();


            // Load sheets if needed.
            //
            App.MainForm.SingleView.LoadSheets();


            //30.0.44-5 Raise an event here to do final processing
            //after a list file has been created.  Note that OperationStarting
            //commands were done in MainForm _RunCreateIndex_Click routine.
            //
            if (ProcessingFinishedEvent != null)
            {
                // The null check is needed because raising an event with no subscribers would
                // throw.
                ProcessingFinishedEvent();
            }
            
        }


    }
}
