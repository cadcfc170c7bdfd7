/*
 * Collects the user's choices from the RefTools dialog into a processing-instructions document,
 * then either applies them to the open design file through App.SendMessage or runs them over many
 * files in a separate MicroStation process. The multi-file paths fill the file list (and, when
 * modifying, the operations first), confirm with the user, and write ProcessDocument.xml and
 * ListFile.txt into the temp folder. RunBatch then switches the host to a temporary design file,
 * writes BatchSettings.xml, starts MicroStation and waits for it. After that it reopens the saved
 * design file and shows a report page. Report generation for the current file writes XML, XSL and
 * HTML files built from embedded resources. Failures are mostly turned into message boxes or log
 * lines rather than thrown to callers.
 */
using System;
using System.IO;
using System.Xml;
using System.Windows.Forms;
using System.Diagnostics;

namespace APP.Methods
{
    internal class Process
    {
        #region " Properties "

            /// <summary>
            /// Shared with the three CMBATCH helpers, which receive the same instance in the
            /// constructor; dialog controls and messages to the host are reached through it.
            /// </summary>
            internal Application App;
            internal APP.Methods._Process.CMBATCH_STARTUP CMBATCH_STARTUP;
            internal APP.Methods._Process.CMBATCH_PROCESS CMBATCH_PROCESS;
            internal APP.Methods._Process.CMBATCH_FINISH CMBATCH_FINISH;

        #endregion


        #region " Members "

            /// <summary>
            /// Created anew by each top-level SetFilesToBeProcessed call and closed in its finally;
            /// the recursive overload relies on it having been set first.
            /// </summary>
            private APP.Dialogs.ProgressDialog Progress;
            /// <summary>
            /// Count of accepted files, reset for each search and kept across the recursion, so the
            /// progress title shows a running total over all subfolders.
            /// </summary>
            private int FileCounter;
            /// <summary>
            /// Prefix for the progress dialog's text, with the count appended; 12 accepted files
            /// give "Finding Files...    12".
            /// </summary>
            private string ProgressTitle = "Finding Files...    ";
            /// <summary>
            /// Set by RunBatch before LaunchMicroStation reads it to decide whether to add the "-r
            /// " switch.
            /// </summary>
            private bool RunReadOnly;

        #endregion


        #region " Constructors "

            internal Process(Application app)
            {
                App = app;
                CMBATCH_STARTUP = new APP.Methods._Process.CMBATCH_STARTUP(App);
                CMBATCH_PROCESS = new APP.Methods._Process.CMBATCH_PROCESS(App);
                CMBATCH_FINISH = new APP.Methods._Process.CMBATCH_FINISH(App);
            }

        #endregion


        #region " Methods - Building Process Instruction Document "

        /// <summary>
        /// Entry point for the file search: opens a progress dialog, turns the folder text into a
        /// DirectoryInfo and walks it. A folder string the DirectoryInfo constructor rejects, such
        /// as an empty one, leaves the document with no files, and both callers then show "No
        /// matching files found". A folder that does not exist passes this step and makes GetFiles
        /// throw later; the finally still closes the dialog, and the exception reaches the caller.
        /// </summary>
        private void SetFilesToBeProcessed(APP.Documents.ProcessingInstructions.Document process_document)
        {
            Progress = new APP.Dialogs.ProgressDialog(App, ProgressTitle);
            Progress.Show();
            // The range is set once to 0 to 100, and IncrementProgressBar is called once per file
            // seen, whatever the total number of files.
            Progress.SetProgressBarRange(0, 100);
            // Reset so a second search does not continue the previous count.
            FileCounter = 0;

            try
            {
                DirectoryInfo di = null;

                try
                {
                    di = new DirectoryInfo(App.RefToolsDialog.txtSelectedFolder.Text);
                }
                catch
                {
                    di = null;
                }

                if (di == null)
                {
                    return;
                }

                SetFilesToBeProcessed(process_document, di);

            }
            finally
            {
                Progress.Close();
            }
        }

        /// <summary>
        /// Recursive walk, depth first, with a folder's files handled before its subfolders. A file
        /// is added only when it passes the include list, is not matched by the ignore list, and
        /// the host answers TRUE to the design-file check, tested in that order. Because of that
        /// order, the message round trip happens only for files the patterns already accept.
        /// </summary>
        private void SetFilesToBeProcessed(APP.Documents.ProcessingInstructions.Document process_document, DirectoryInfo current_dir)
        {
            // Lists only this folder's files; subfolders are handled by the recursion below.
            FileInfo[] fi_list = current_dir.GetFiles();
            string format = "";
            foreach (FileInfo fi in fi_list)
            {
                // Counts every file looked at, including the ones rejected below.
                Progress.IncrementProgressBar();

                if (!IncludeFile(fi.Name))
                {
                    continue;
                }
                if (IgnoreFile(fi.Name))
                {
                    continue;
                }

                // The reply is trimmed and upper-cased before the comparison, so " true " is
                // accepted, and any other reply, including an empty one, rejects the file.
                format = App.SendMessage("CheckMicroStationDesignFile:" + fi.FullName);

                format = format.Trim().ToUpper();
                if (format != "TRUE")
                {
                    continue;
                }

                // The full path is stored, so files with the same name in different subfolders are
                // kept as separate entries.
                process_document.AddFileToProcess(fi.FullName);
                FileCounter++;
                Progress.Text = ProgressTitle + FileCounter.ToString("N0");
            }

            // Subfolders are walked only when the checkbox is set; each child repeats the whole
            // check, so nesting of any depth is searched.
            if (App.RefToolsDialog.chkProcessSubfolders.Checked)
            {
                DirectoryInfo[] di_list = current_dir.GetDirectories();
                foreach (DirectoryInfo di in di_list)
                {
                    SetFilesToBeProcessed(process_document, di);
                }
            }
        }

        /// <summary>
        /// Reads the semicolon-separated include list from the dialog. Entries are trimmed and
        /// tried in order, and the first one CompareFilename accepts makes the file included. For
        /// "*.dgn; *.dwg" the entries tried are "*.dgn" and "*.dwg"; when no entry matches, the
        /// result is false.
        /// </summary>
        private bool IncludeFile(string filename)
        {
            string pattern = App.RefToolsDialog.txtIncludePattern.Text;
            string[] patterns = pattern.Split(';');

            if (patterns.Length <= 0)
            {
                return true;
            }

            foreach (string p in patterns)
            {
                string pat = p.Trim();
                // An empty entry is skipped. Every file is accepted only when every entry is
                // empty.
                if (pat.Length <= 0)
                {
                    if (pattern.Replace(";", "").Trim().Length <= 0)
                    {
                        return true;
                    }
                    continue;
                }
                if (BRIVABEX.Helpers.StringHelper.CompareFilename(filename, pat))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Uses the same list format as the include check, and a matching entry drops the file from
        /// the search. An empty ignore text splits into a single empty entry, so nothing is
        /// ignored.
        /// </summary>
        private bool IgnoreFile(string filename)
        {
            string pattern = App.RefToolsDialog.txtIgnorePattern.Text;
            string[] patterns = pattern.Split(';');

            if (patterns.Length <= 0)
            {
                return false;
            }

            foreach (string p in patterns)
            {
                string pat = p.Trim();
                if (pat.Length <= 0)
                {
                    return false;
                }
                if (BRIVABEX.Helpers.StringHelper.CompareFilename(filename, pat))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Builds one ModifyReference operation for each tab after the first; tab 0 is skipped, so
        /// a dialog with one tab or none adds nothing. Each later tab must hold a RefTools
        /// ModifyReference control as its first child. A tab's operation is added only when at
        /// least one modify value or level line is set; search criteria alone do not count.
        /// </summary>
        internal void SetFileOperations(APP.Documents.ProcessingInstructions.Document process_document)
        {
            int tab_count = App.RefToolsDialog.tabControl1.TabPages.Count;
            if (tab_count <= 1)
            {
                return;
            }
            for (int i = 1; i < tab_count; i++)
            {
                //CONTROL VARIABLES
                APP.Documents.ProcessingInstructions.FileOperations.ModifyReference file_operation = new APP.Documents.ProcessingInstructions.FileOperations.ModifyReference();
                int criteria_count = 0;
                int operation_count = 0;

                //GET TAB PAGE
                TabPage tabpage = App.RefToolsDialog.tabControl1.TabPages[i];
                // Direct cast: a different control type in Controls[0] raises
                // InvalidCastException, and a tab with no controls raises an index error.
                APP.Dialogs.RefTools.FileOperations.ModifyReference modifydialog = (APP.Dialogs.RefTools.FileOperations.ModifyReference)tabpage.Controls[0];

                #region " ModifyReference "

                //GET SEARCH CRITERIA
                if (modifydialog.chkSearchLogical.Checked)
                {
                    // Each checked search box sets Active and copies its text unchanged; unchecked
                    // boxes leave the defaults of a new ModifyReference.
                    file_operation.Criteria.Logical.Active = true;
                    file_operation.Criteria.Logical.Value = modifydialog.txtSearchLogical.Text;
                    criteria_count++;
                }
                if (modifydialog.chkSearchDescription.Checked)
                {
                    file_operation.Criteria.Description.Active = true;
                    file_operation.Criteria.Description.Value = modifydialog.txtSearchDescription.Text;
                    criteria_count++;
                }
                if (modifydialog.chkSearchFileName.Checked)
                {
                    file_operation.Criteria.FileName.Active = true;
                    file_operation.Criteria.FileName.Value = modifydialog.txtSearchFileName.Text;
                    criteria_count++;
                }
                if (modifydialog.chkSearchModel.Checked)
                {
                    file_operation.Criteria.Model.Active = true;
                    file_operation.Criteria.Model.Value = modifydialog.txtSearchModel.Text;
                    criteria_count++;
                }

                //GET MODIFY VALUES
                if (modifydialog.chkModifyLogical.Checked)
                {
                    file_operation.Modify.Logical.Active = true;
                    file_operation.Modify.Logical.Value = modifydialog.txtModifyLogical.Text;
                    operation_count++;
                }
                if (modifydialog.chkModifyDescription.Checked)
                {
                    file_operation.Modify.Description.Active = true;
                    file_operation.Modify.Description.Value = modifydialog.txtModifyDescription.Text;
                    operation_count++;
                }
                if (modifydialog.chkModifyFileName.Checked)
                {
                    file_operation.Modify.FileName.Active = true;
                    file_operation.Modify.FileName.Value = modifydialog.txtModifyFileName.Text;
                    operation_count++;
                }
                if (modifydialog.chkModifyModel.Checked)
                {
                    file_operation.Modify.Model.Active = true;
                    file_operation.Modify.Model.Value = modifydialog.txtModifyModel.Text;
                    operation_count++;
                }
                if (modifydialog.chkModifyTrueScale.Checked)
                {
                    file_operation.Modify.TrueScale.Active = true;
                    // True scale comes from the combo box's Text rather than a selected index, so
                    // a typed value passes through as entered.
                    file_operation.Modify.TrueScale.Value = modifydialog.cboModifyTrueScale.Text;
                    operation_count++;
                }
                if (modifydialog.chkRemovePath.Checked)
                {
                    file_operation.Modify.RemovePath.Active = true;
                    // Remove-path has no text field; a checked box stores the literal string
                    // "true".
                    file_operation.Modify.RemovePath.Value = "true";
                    operation_count++;
                }

                //GET LEVELS OFF
                string levelsoff = modifydialog.txtLevelsOff.Text.Trim();
                string[] levelsoff_list = levelsoff.Split('\n');
                foreach (string levnum in levelsoff_list)
                {
                    if (levnum.Trim().Length <= 0)
                    {
                        continue;
                    }
                    APP.Documents.ProcessingInstructions.FileOperations.ModifyReference.LevelNode levelnode = new APP.Documents.ProcessingInstructions.FileOperations.ModifyReference.LevelNode();
                    levelnode.Name = levnum.Trim();
                    levelnode.Value = "off";
                    file_operation.Modify.Levels.Add(levelnode);
                    // Each level line counts as one operation, so a tab with only level changes is
                    // still added.
                    operation_count++;
                }

                //GET LEVELS ON
                string levelson = modifydialog.txtLevelsOn.Text.Trim();
                string[] levelson_list = levelson.Split('\n');
                foreach (string levnum in levelson_list)
                {
                    if (levnum.Trim().Length <= 0)
                    {
                        continue;
                    }
                    APP.Documents.ProcessingInstructions.FileOperations.ModifyReference.LevelNode levelnode = new APP.Documents.ProcessingInstructions.FileOperations.ModifyReference.LevelNode();
                    levelnode.Name = levnum.Trim();
                    levelnode.Value = "on";
                    file_operation.Modify.Levels.Add(levelnode);
                    operation_count++;
                }

                //ADD FILE OPERATION
                if (operation_count <= 0)
                {
                    continue;
                }
                process_document.AddFileOperation(file_operation);

                #endregion

            }

        }

        /// <summary>
        /// Returns the FileOperations element as a string for the ModifyReferences message, or an
        /// empty string plus a log line when the document has no such node.
        /// </summary>
        internal string GetInstructionsNodeXml(APP.Documents.ProcessingInstructions.Document process_document)
        {
            XmlNode fileops_node = process_document.GetXmlNode("/ProcessingInstructions/FileOperations");
            if (fileops_node == null)
            {
                App.WriteToLog(".. No file operations to perform");
                return "";
            }

            // OuterXml includes the element's own tag and attributes, which is where the namespace
            // declaration removed below appears.
            string xml = fileops_node.OuterXml;

            //REMOVE EXTRANEOUS XML MARKUP (FEATURING CR-LF CHARACTERS)
            int pos1 = xml.IndexOf(" xmlns:xsi=");
            if (pos1 > 0)
            {
                int pos2 = xml.IndexOf("\"", pos1);
                if (pos2 > 0)
                {
                    int pos3 = xml.IndexOf("\"", pos2 + 1);
                    if ((pos3 > 0) && (pos3 < xml.Length - 1))
                    {
                        xml = xml.Substring(0, pos1) + xml.Substring(pos3 + 1);
                    }
                }
            }

            //SWITCH XSI:TYPE WITH TYPE (NEED XSI DECLARATION TO USE XSI:TYPE)
            xml = xml.Replace(" xsi:type=", " type=");

            return xml;
        }

        #endregion


        #region " Methods - Run Batch "

        /// <summary>
        /// Runs in three separately guarded stages, so the original design file is restored and the
        /// finish step runs even when preparing or launching MicroStation fails. Each error is
        /// shown in a message box and not passed on, so callers cannot tell whether the batch
        /// succeeded.
        /// </summary>
        private void RunBatch(bool read_only)
        {
            // Cleared first so that if OpenTemporaryDesignFile fails before reading the current
            // path, RestoreOriginalDesignFile does not reopen a path left over from an earlier
            // run.
            App.SavedDgnFullPath = "";

            try
            {
                // Must be set before LaunchMicroStation, which reads it when building the startup
                // switches.
                RunReadOnly = read_only;
                OpenTemporaryDesignFile();
                LaunchMicroStation();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }

            try
            {
                RestoreOriginalDesignFile();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }

            try
            {
                ProcessingFinished();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Records the open design file's path before switching the host to the temporary file, so
        /// the file can be reopened afterwards. If the temporary file cannot be created or opened,
        /// the method throws with that path in the message, and RunBatch shows it.
        /// </summary>
        private void OpenTemporaryDesignFile()
        {
            App.SavedDgnFullPath = App.SendMessage("GetDesignFileFullPath");
            if (App.CreateTemporaryDesignFile() == false)
            {
                throw new Exception("Unable to create temporary design file.\n\n" + App.TempDgnFilePath);
            }

            //OPEN TEMPORARY DESIGN FILE
            if (App.OpenDesignFile(App.TempDgnFilePath, true) == false)
            {
                throw new Exception("Unable to open temporary design file: \n\n" + App.TempDgnFilePath);
            }

            //MINIMIZE MICROSTATION
            App.SendMessage("MinimizeMicroStation");
        }

        /// <summary>
        /// Writes BatchSettings.xml into the temp folder and starts a second MicroStation with the
        /// same switches, then blocks until that process exits. The switch string is stored in the
        /// settings document's Parameters node and is also passed on the command line. The startup,
        /// process and finish keyins each load RefTools.ma with a different ?CMBATCH argument.
        /// </summary>
        private void LaunchMicroStation()
        {
            #region " Set MicroStation startup command line parameters "

            //GET MICROSTATION APPLICATION FULLPATH
            string microstationexe_path = App.GetMicroStationExePath();
            
            //SET APPLICATION FULLPATHS
            string microstationbatch_fullpath = App.AssemblyFolderPath + "BRIVABEX.Batch.ma";
            // The application files are expected beside this assembly; AssemblyFolderPath is
            // joined without a separator, so it has to end with one.
            string refTools_fullpath = App.AssemblyFolderPath + "RefTools.ma";
            string fdotconfig_fullpath = App.AssemblyFolderPath + "PeltelinConfig.ma";

            //SET TEMP FULLPATHS
            string batchsettings_fullpath = App.TempFolderPath + "BatchSettings.xml";

            //GET CM_BATCH PROCESSING OPTIONS
            string username = App.SendMessage("ExpandConfigValue:_USTN_USERNAME");
            // A missing user name stops the launch before any file is written; RunBatch shows the
            // message and goes on to restore the original file.
            if (username.Length <= 0)
            {
                throw new Exception("_USTN_USERNAME not defined.");
            }

            // The user settings path is optional; when it is empty, no _USTN_USER switch is added.
            string ustnuser = App.SendMessage("ExpandConfigValue:_USTN_USER");
            if (ustnuser.Length > 0)
            {
                ustnuser = ustnuser.Trim().ToUpper();
            }

            //SET MICROSTATION STARTUP PARAMETERS
            string sSTARTUP = "";
            try
            {
                // For read-only runs, -r is placed first, ahead of the quoted switches.
                if (RunReadOnly == true)
                {
                    sSTARTUP = "-r ";
                }
                //USE EXPLICIT SETTINGFOLDER
                if (ustnuser.Length > 0)
                {
                    //CONVERT '\' TO '/' BECAUSE OF BATCH EXTENDED COMMAND LINE PARSING PROBLEM
                    ustnuser = ustnuser.Replace("\\", "/");
                    // Each switch is quoted and followed by a space. A user path C:\A\B becomes
                    // C:/A/B after upper-casing and the replace, giving "-ws_USTN_USER=C:/A/B".
                    sSTARTUP = sSTARTUP + "\"-ws_USTN_USER=" + ustnuser + "\" ";
                }
                sSTARTUP = sSTARTUP + "\"-wu" + username + "\" ";
                //-WA (MACRO/APPLICATION PATH -ADDITIVE LOAD)
                sSTARTUP = sSTARTUP + "\"-wa" + microstationbatch_fullpath + "\" ";
                //SET INPUTQ COMMAND
                sSTARTUP = sSTARTUP + "\"-wsCMBATCH_CMD=|Batch=" + batchsettings_fullpath + "\" ";
                //SET DESIGN FILE
                sSTARTUP = sSTARTUP + "\"-wsCMBATCH_DGN=" + App.TempDgnFilePath + "\" ";
                //SET REPORT FOLDER
                sSTARTUP = sSTARTUP + "\"-wsPELTELIN_REFTOOLS_TEMP_DIR=" + App.TempFolderPath + "\" ";
                //TURNOFF OVERVU AND ONLYSHOW LEVELS
                sSTARTUP = sSTARTUP + "\"-wsPELTELIN_OVERVU=0\" ";
                // Passed as switches, so these values apply to the launched session.
                sSTARTUP = sSTARTUP + "\"-wsPELTELIN_LEVELFILTER=0\" ";
            }
            catch (Exception ex)
            {
                // Wrapped so that the message RunBatch shows names the stage that failed.
                throw new Exception("Unable to create batch settings parameters.\n\n" + ex.Message);
            }

            #endregion


            #region " Build batch settings document "

            //BUILD BATCH SETTINGS DOCUMENT
            XmlDocument xmldoc = new XmlDocument();
            // The template comes from an embedded resource, and the XPath nodes set below are
            // looked up in it.
            string xml_batchsettings = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("RefTools.APP.Resources.XML.BatchSettingsDocument.xml");
            // Same temp path the multi-file callers write the list of paths to, so the batch reads
            // that list.
            string listfile = App.TempFolderPath + "ListFile.txt";
            //BUILD STARTUP COMMAND
            string mdlstartup = "";
            //BUILD PROCESS COMMAND
            string mdlcommand = "";
            try
            {
                xmldoc.LoadXml(xml_batchsettings);

                string xml_node = "";

                //SET MICROSTATION PATH
                xml_node = "/BatchSettingsDocument/MicroStation/FilePath";
                BRIVABEX.Helpers.XmlHelper.SetInnerText(xmldoc, xml_node, microstationexe_path);

                //SET MICROSTATION PARAMETERS
                xml_node = "/BatchSettingsDocument/MicroStation/Parameters";
                BRIVABEX.Helpers.XmlHelper.SetInnerText(xmldoc, xml_node, sSTARTUP);

                //SET LIST FILE
                xml_node = "/BatchSettingsDocument/DesignFiles/ListFile";
                BRIVABEX.Helpers.XmlHelper.SetInnerText(xmldoc, xml_node, listfile);


                #region " BUILD STARTUP COMMAND "

                mdlstartup = "MDL UNLOAD OLECNTR";
                // Three keyins separated by semicolons: unload OLECNTR, load the config
                // application with the saved original path as its argument, then load RefTools.ma
                // with ?CMBATCH-STARTUP.
                mdlstartup = mdlstartup + ";MDL LOAD \"" + fdotconfig_fullpath + "\" \"" + App.SavedDgnFullPath + "\"";
                mdlstartup = mdlstartup + ";MDL LOAD \"" + refTools_fullpath + "\" ?CMBATCH-STARTUP";
                //SET CMBATCH STARTUP COMMAND
                xml_node = "/BatchSettingsDocument/Operations/StartupCommand";
                BRIVABEX.Helpers.XmlHelper.SetInnerText(xmldoc, xml_node, mdlstartup);

                #endregion


                #region " BUILD PROCESS COMMAND "

                //BUILD PROCESS COMMAND
                mdlcommand = "MDL LOAD \"" + refTools_fullpath + "\" ?CMBATCH-PROCESS";
                //SET CMBATCH PROCESS COMMAND
                xml_node = "/BatchSettingsDocument/Operations/ProcessCommand";
                BRIVABEX.Helpers.XmlHelper.SetInnerText(xmldoc, xml_node, mdlcommand);

                #endregion


                #region " BUILD FINISH COMMAND "

                //BUILD FINISH COMMAND
                mdlcommand = "MDL LOAD \"" + refTools_fullpath + "\" ?CMBATCH-FINISH";
                //SET CMBATCH FINISH COMMAND
                xml_node = "/BatchSettingsDocument/Operations/FinishCommand";
                // mdlcommand was already written to ProcessCommand, so reusing the variable for
                // the finish command leaves that node unchanged.
                BRIVABEX.Helpers.XmlHelper.SetInnerText(xmldoc, xml_node, mdlcommand);

                #endregion

                // Saved before the launch because the -wsCMBATCH_CMD switch points the batch at
                // this file.
                xmldoc.Save(batchsettings_fullpath);
            }
            catch (Exception ex)
            {
                // Any load, lookup or save error becomes one message and stops the launch.
                throw new Exception("System error.  Unable to load batch settings document.\n\n" + ex.Message);
            }

            #endregion


            #region " Launch MicroStation and Wait for it to finish "

            //LAUNCH THE MICROSTATION
            System.Diagnostics.Process msprocess = new System.Diagnostics.Process();
            msprocess.EnableRaisingEvents = false;
            msprocess.StartInfo.FileName = microstationexe_path;
            msprocess.StartInfo.Arguments = sSTARTUP;
            // No working directory or window style is set; the arguments are the same string that
            // was stored in Parameters.
            msprocess.Start();
            // Blocks the calling thread, including the dialog's UI, until the batch MicroStation
            // exits; only then are the original file and the report handled.
            msprocess.WaitForExit();

            #endregion

        }

        /// <summary>
        /// Brings the host window back and reopens the design file recorded by
        /// OpenTemporaryDesignFile; when no path was recorded, only the window messages are sent.
        /// </summary>
        private void RestoreOriginalDesignFile()
        {
            //RESTORE MICROSTATION WINDOW
            App.SendMessage("RestoreMicroStation");

            //GIVE FOCUS BACK TO MICROSTATION
            App.SendMessage("SetMicroStationFocus");

            //OPEN ORIGINAL DESIGN FILE IN MICROSTATION
            if (App.SavedDgnFullPath != "")
            {
                if (App.OpenDesignFile(App.SavedDgnFullPath, false) == false)
                {
                    throw new Exception("Unable to open original design file: \n\n" + App.SavedDgnFullPath);
                }
            }
        }

        /// <summary>
        /// Brings the RefTools dialog to the front by setting TopMost around a hide and show, then
        /// asks the host to focus it by its handle, sent as a decimal number.
        /// </summary>
        private void ProcessingFinished()
        {
            //BRING REFTOOLS BACK TO FORE
            App.RefToolsDialog.TopMost = true;
            App.RefToolsDialog.Hide();
            App.RefToolsDialog.Show();
            App.RefToolsDialog.TopMost = false;
            App.SendMessage("SetFocus:" + App.RefToolsDialog.Handle.ToString());

            //DISPLAY THE REPORTS LOG FILE
            String htm_fullpath = "";
            // RefToolsReports.htm takes priority; when it exists it is opened and the summary file
            // is not.
            htm_fullpath = App.TempFolderPath + "RefToolsReports.htm";
            try
            {
                if (System.IO.File.Exists(htm_fullpath))
                {
                    BRIVABEX.Helpers.AssemblyHelper.RunProgram(htm_fullpath, "", false);
                    return;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Unable to launch external program to view report file " + htm_fullpath + "\n\n" + ex.Message);
            }

            // Reached only when the reports file is missing.
            htm_fullpath = App.TempFolderPath + "BatchSettings.Process.Summary.htm";
            try
            {
                if (System.IO.File.Exists(htm_fullpath))
                {
                    BRIVABEX.Helpers.AssemblyHelper.RunProgram(htm_fullpath, "", false);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Unable to launch external program to view report file " + htm_fullpath + "\n\n" + ex.Message);
            }
        }

        #endregion


        #region " Generate Reports "

        /// <summary>
        /// Reports on the open design file without a batch. It asks the host for the file's info,
        /// builds a one-file report document, writes the report files to the temp folder and opens
        /// the HTML page.
        /// </summary>
        internal void GenerateReportsCurrentDesignFile()
        {
            //INITIALIZE THE TEMP FOLDER
            App.InitializeTempFolder();

            //GET CURRENTLY OPEN DESIGN FILE PATH
            string dgnfile_fullpath = App.SendMessage("GetDesignFileFullPath");
            string dgnfile_format = App.SendMessage("GetDesignFileFormat");
            App.WriteToLog("Generate reports for current design file: [" + dgnfile_format + "] " + dgnfile_fullpath);

            try
            {
                string reports_filepath = App.TempFolderPath + "RefToolsReports.htm";

                //CREATE A NEW REPORT DOCUMENT
                APP.Documents.DesignFilesReport.Document REPORTDOC = new APP.Documents.DesignFilesReport.Document();

                //GET REFERENCE FILE INFO FROM THE CURRENT DESIGN FILE
                APP.Documents.DesignFilesReport.DesignFiles.DesignFile dgnfile = null;
                string dgnfile_info = App.SendMessage("GetDesignFileInfo");
                try
                {
                    // A reply that Create cannot parse is logged, and the report is still written,
                    // with no file in it.
                    dgnfile = APP.Documents.DesignFilesReport.DesignFiles.DesignFile.Create(dgnfile_info);
                    dgnfile.FileFormat = dgnfile_format;
                    App.WriteToLog(".. Get design file info = SUCCESS");
                }
                catch
                {
                    App.WriteToLog(".. Get design file info = ERROR");
                }

                //ADD DESIGN FILE
                if (dgnfile != null)
                {
                    App.WriteToLog(".. Add design file info to collection");
                    REPORTDOC.AddFile(dgnfile);
                }

                //CREATE TEMP REPORT FILES
                App.WriteToLog(".. Create report files");
                try
                {
                    // Write failures are ignored here. SaveReportFiles writes RefToolsReports.htm
                    // last, so a failure before that point leads to the "not generated" message
                    // below.
                    SaveReportFiles(REPORTDOC, App.TempFolderPath);
                }
                catch
                {
                }

                //DISPLAY THE REPORTS LOG FILE
                App.WriteToLog(".. Display report files");
                try
                {
                    if (System.IO.File.Exists(reports_filepath))
                    {
                        BRIVABEX.Helpers.AssemblyHelper.RunProgram(reports_filepath, "", false);
                    }
                    else
                    {
                        MessageBox.Show("Reports file not generated.", "RefTools");
                    }
                }
                catch
                {
                    string errmsg = "Unable to launch external program to view report file " + reports_filepath;
                    MessageBox.Show(errmsg);
                }
            }
            catch
            {
            }

            App.WriteToLog("[FINISHED]");

        }

        /// <summary>
        /// Finds matching files, confirms with the user, saves ProcessDocument.xml and
        /// ListFile.txt, and runs the batch read-only. Each early stop throws an empty Exception
        /// that the outer catch swallows, which skips straight to the [FINISHED] log line.
        /// </summary>
        internal void GenerateReportsMultipleDesignFiles()
        {
            // Set only after RunBatch returns. RunBatch catches its own errors, so once it has
            // been called, [FINISHED] is not logged here.
            bool BatchInProgress = false;
            App.InitializeTempFolder();

            App.WriteToLog("Generate reports for multiple design files:");

            try
            {
                string processdoc_filepath = App.TempFolderPath + "ProcessDocument.xml";
                string listfile_fullpath = App.TempFolderPath + "ListFile.txt";
                string reports_filepath = App.TempFolderPath + "RefToolsReports.htm";

                //GENERATE PROCESSING INSTRUCTIONS DOCUMENT
                APP.Documents.ProcessingInstructions.Document PROCESS_DOCUMENT = new APP.Documents.ProcessingInstructions.Document();


                #region " BUILD PROCESS DOCUMENT, SAVE PROCESS DOCUMENT AND LIST FILE "

                //SET THE FILES TO BE PROCESSED
                App.WriteToLog(".. Get files to be processed");
                SetFilesToBeProcessed(PROCESS_DOCUMENT);
                // Taken from the document after the recursive search, so the count covers all
                // subfolders.
                int FilesFound = PROCESS_DOCUMENT.FilesToProcess.Count;
                if (FilesFound <= 0)
                {
                    MessageBox.Show("No matching files found.", "RefTools");
                    throw new Exception();
                }
                App.WriteToLog(".. " + FilesFound.ToString() + " files to process");

                string msg = "Found " + FilesFound.ToString() + " files.";
                msg = msg + "\n\nNOTE: Generating reports will not modify design files.";
                msg = msg + "\nContinue?";
                DialogResult btn = MessageBox.Show(msg, "RefTools", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);
                // Cancel stops the run before anything is written to the temp folder.
                if (btn == DialogResult.Cancel)
                {
                    throw new Exception();
                }

                //SAVE THE PROCESS DOCUMENT
                try
                {
                    // Saved before the list file; a save error shows a message, logs it and ends
                    // the run.
                    PROCESS_DOCUMENT.Save(processdoc_filepath);
                    App.WriteToLog(".. Saved process document: " + processdoc_filepath);
                }
                catch
                {
                    MessageBox.Show(string.Format("Unable to save process document {0}", processdoc_filepath));
                    App.WriteToLog(".. ERROR - Unable to save process document: " + processdoc_filepath);
                    throw new Exception();
                }

                //SAVE THE LIST FILE
                try
                {
                    if (File.Exists(listfile_fullpath))
                    {
                        // Deleted first, because AppendText would otherwise add to an old list.
                        File.Delete(listfile_fullpath);
                    }
                    FileInfo fi = null;
                    StreamWriter sw = null;
                    try
                    {
                        fi = new FileInfo(listfile_fullpath);
                        sw = fi.AppendText();
                        // One full path per line, in the order the search found the files.
                        foreach (APP.Documents.ProcessingInstructions.FilesToProcess.FileToProcess fileop in PROCESS_DOCUMENT.FilesToProcess)
                        {
                            //WRITE LINE TO LIST FILE
                            sw.WriteLine(fileop.FullPath);
                        }
                    }
                    finally
                    {
                        if (sw != null)
                        {
                            //FLUSH AND CLOSE LIST FILE
                            sw.Flush();
                            // Flush and Close run in finally, so the file is complete before the
                            // batch reads it and is released even when a write fails before the
                            // outer catch reports it.
                            sw.Close();
                            sw = null;
                        }
                        fi = null;
                    }
                }
                catch
                {
                    MessageBox.Show(string.Format("Unable to save list file {0}", listfile_fullpath));
                    throw new Exception();
                }
                App.WriteToLog(processdoc_filepath);
                App.WriteToLog("");

                #endregion

                // Passing true makes LaunchMicroStation add the -r switch.
                RunBatch(true);
                BatchInProgress = true;

            }
            catch
            {
            }

            if (!BatchInProgress)
            {
                App.WriteToLog("[FINISHED]");
            }
        }

        #endregion


        #region " Modify Current Design File "

        /// <summary>
        /// Applies the dialog's operations to the open design file through the host, then sends a
        /// reload keyin. If the temp folder cannot be set up, the method returns before anything is
        /// logged.
        /// </summary>
        internal void ModifyCurrentDesignFile()
        {
            try
            {
                App.InitializeTempFolder();
            }
            catch
            {
                return;
            }

            //GET CURRENTLY OPEN DESIGN FILE PATH
            string dgnfile_fullpath = App.SendMessage("GetDesignFileFullPath");
            string dgnfile_format = App.SendMessage("GetDesignFileFormat");

            App.WriteToLog(".. Process current design file: [" + dgnfile_format + "] " + dgnfile_fullpath);

            try
            {
                //GENERATE PROCESSING INSTRUCTIONS DOCUMENT
                APP.Documents.ProcessingInstructions.Document PROCESS_DOCUMENT = new APP.Documents.ProcessingInstructions.Document();

                //SET THE FILEOPERATIONS IN THE PROCESSING INSTRUCTIONS DOCUMENT
                App.WriteToLog(".. Set file operations");

                SetFileOperations(PROCESS_DOCUMENT);
                // When no tab has modify values, this message is shown and the empty throw jumps
                // to the catch, so only [FINISHED] follows.
                if (PROCESS_DOCUMENT.FileOperations.Count <= 0)
                {
                    MessageBox.Show("No file operations specified.");
                    throw new Exception();
                }

                App.WriteToLog(".. Process current design file");

                ModifyCurrentDesignFile(PROCESS_DOCUMENT);

                App.WriteToLog(".. Reload design file");

                //TELL MICROSTATION TO RELOAD THE CURRENT DESIGN FILE 
                App.SendMessage("SendMicroStationKeyin:RD=");

            }
            catch
            {
            }

            App.WriteToLog("[FINISHED]");

        }

        /// <summary>
        /// Sends the FileOperations XML to the host in one ModifyReferences message. A design file
        /// the host reports as read-only is skipped with a log line. A reply bool.Parse cannot
        /// read, such as an empty string, throws FormatException, which is swallowed, and
        /// processing goes on as if the file were writable.
        /// </summary>
        internal void ModifyCurrentDesignFile(APP.Documents.ProcessingInstructions.Document process_document)
        {
            try
            {
                //CHECK IF DESIGN FILE IS READ ONLY AND BAIL IF SO
                bool dgnfile_readonly = false;
                try
                {
                    dgnfile_readonly = bool.Parse(App.SendMessage("GetDesignFileReadOnly"));
                    if (dgnfile_readonly)
                    {
                        App.WriteToLog(".. Design file is read-only");
                        return;
                    }
                }
                catch
                {
                }


                //GET PROCESSING INSTRUCTIONS XML NODE
                string instructions_xml = GetInstructionsNodeXml(process_document);

                //SEND MESSAGE TO MICROSTATION TO PROCESS DESIGN FILE
                App.WriteToLog(".. Modify reference files");
                // The XML follows the colon directly; when the document has no file operations,
                // nothing follows it.
                App.SendMessage("ModifyReferences:" + instructions_xml);
                App.WriteToLog("");

            }
            catch
            {
            }
        }

        #endregion


        #region " Modify Multiple Design Files "

        /// <summary>
        /// Follows the same steps as GenerateReportsMultipleDesignFiles with a different
        /// confirmation text, except that file operations are collected and required first and the
        /// batch runs writable.
        /// </summary>
        internal void ModifyMultipleDesignFiles()
        {
            bool BatchInProgress = false;
            App.InitializeTempFolder();

            App.WriteToLog("[PROCESS MULTIPLE DESIGN FILES]");

            try
            {
                string processdoc_filepath = App.TempFolderPath + "ProcessDocument.xml";
                string listfile_fullpath = App.TempFolderPath + "ListFile.txt";

                //GENERATE PROCESSING INSTRUCTIONS DOCUMENT
                APP.Documents.ProcessingInstructions.Document PROCESS_DOCUMENT = new APP.Documents.ProcessingInstructions.Document();


                #region " BUILD PROCESS DOCUMENT, SAVE PROCESS DOCUMENT AND LIST FILE "

                //SET THE FILEOPERATIONS IN THE PROCESSING INSTRUCTIONS DOCUMENT
                SetFileOperations(PROCESS_DOCUMENT);
                // Operations are checked before the folder search, so a run with nothing to modify
                // never scans the disk.
                if (PROCESS_DOCUMENT.FileOperations.Count <= 0)
                {
                    MessageBox.Show("No file operations specified.");
                    throw new Exception();
                }

                //SET THE FILES DOCUMENTS TO BE PROCESSED IN THE PROCESSING INSTRUCTIONS DOCUMENT
                SetFilesToBeProcessed(PROCESS_DOCUMENT);
                // An empty result shows a message and ends the run before the confirmation box.
                if (PROCESS_DOCUMENT.FilesToProcess.Count <= 0)
                {
                    MessageBox.Show("No matching files found.");
                    throw new Exception();
                }
                int FilesFound = PROCESS_DOCUMENT.FilesToProcess.Count;
                if (FilesFound <= 0)
                {
                    MessageBox.Show("No matching files found.", "RefTools");
                    throw new Exception();
                }

                string msg = "Found " + FilesFound.ToString() + " files.";
                msg = msg + "\n\nNOTE: This will modify specified design files.";
                msg = msg + "\nContinue?";
                DialogResult btn = MessageBox.Show(msg, "RefTools", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);
                if (btn == DialogResult.Cancel)
                {
                    throw new Exception();
                }

                //SAVE THE PROCESS DOCUMENT
                try
                {
                    PROCESS_DOCUMENT.Save(processdoc_filepath);
                    App.WriteToLog(".. Saved process document: " + processdoc_filepath);
                }
                catch
                {
                    MessageBox.Show(string.Format("Unable to save process document {0}", processdoc_filepath));
                    App.WriteToLog(".. ERROR - Unable to save process document: " + processdoc_filepath);
                    throw new Exception();
                }

                //SAVE THE LIST FILE
                try
                {
                    if (File.Exists(listfile_fullpath))
                    {
                        File.Delete(listfile_fullpath);
                    }
                    FileInfo fi = null;
                    StreamWriter sw = null;
                    try
                    {
                        fi = new FileInfo(listfile_fullpath);
                        sw = fi.AppendText();
                        foreach (APP.Documents.ProcessingInstructions.FilesToProcess.FileToProcess fileop in PROCESS_DOCUMENT.FilesToProcess)
                        {
                            //WRITE LINE TO LIST FILE
                            sw.WriteLine(fileop.FullPath);
                        }
                    }
                    finally
                    {
                        if (sw != null)
                        {
                            //FLUSH AND CLOSE LIST FILE
                            sw.Flush();
                            sw.Close();
                            sw = null;
                        }
                        fi = null;
                    }
                }
                catch
                {
                    MessageBox.Show(string.Format("Unable to save list file {0}", listfile_fullpath));
                    throw new Exception();
                }
                App.WriteToLog(processdoc_filepath);
                App.WriteToLog("");

                #endregion

                // Passing false leaves out -r, so the batch opens files for writing.
                RunBatch(false);
                BatchInProgress = true;

            }
            catch
            {
            }

            if (!BatchInProgress)
            {
                App.WriteToLog("[FINISHED]");
            }
        }

        #endregion


        #region " Methods - Save Report Files "

        /// <summary>
        /// Writes five files into save_folder_path, which has to end with a separator. These are
        /// two XML reports from the report document, each with its own stylesheet instruction, the
        /// two XSL files from embedded resources, and RefToolsReports.htm last.
        /// </summary>
        internal void SaveReportFiles(APP.Documents.DesignFilesReport.Document reportdoc, string save_folder_path)
        {
            //SET REPORT FILE PATHS
            string output_filepath = save_folder_path + "RefToolsReports.htm";
            string xml_filepath_ReferenceFiles = save_folder_path + "RefToolsReport_ReferenceFiles.xml";
            string xsl_filepath_ReferenceFiles = save_folder_path + "RefToolsReport_ReferenceFiles.xsl";
            string xml_filepath_MissingReferenceFiles = save_folder_path + "RefToolsReport_MissingReferenceFiles.xml";
            string xsl_filepath_MissingReferenceFiles = save_folder_path + "RefToolsReport_MissingReferenceFiles.xsl";

            //GET XML DOCUMENTS FOR EACH REPORT
            XmlDocument xmldoc_ReferenceFiles = reportdoc.GetXmlDocument();
            // Requested a second time for the missing-references report, which gets a different
            // stylesheet instruction below.
            XmlDocument xmldoc_MissingReferenceFiles = reportdoc.GetXmlDocument();

            //ADD PROCESSING INSTRUCTIONS TO XMLDOCUMENTS
            XmlProcessingInstruction xmlpi = null;
            xmlpi = xmldoc_ReferenceFiles.CreateProcessingInstruction("xml-stylesheet", "type=\"text/xsl\" href=\"RefToolsReport_ReferenceFiles.xsl\"");
            // Placed after the first child node, so it follows an XML declaration when the
            // document begins with one.
            xmldoc_ReferenceFiles.InsertAfter(xmlpi, xmldoc_ReferenceFiles.ChildNodes[0]);

            xmlpi = xmldoc_MissingReferenceFiles.CreateProcessingInstruction("xml-stylesheet", "type=\"text/xsl\" href=\"RefToolsReport_MissingReferenceFiles.xsl\"");
            xmldoc_MissingReferenceFiles.InsertAfter(xmlpi, xmldoc_MissingReferenceFiles.ChildNodes[0]);

            xmldoc_ReferenceFiles.Save(xml_filepath_ReferenceFiles);
            xmldoc_MissingReferenceFiles.Save(xml_filepath_MissingReferenceFiles);


            //BUILD XSL FOR XML_REPORT_REFERENCEFILES
            string xsl_ReferenceFiles = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("RefTools.APP.Resources.XSL.RefToolsReport_ReferenceFiles.xsl");
            XmlDocument xsl_report_referencefiles = new XmlDocument();
            // Parsed before saving, so an ill-formed resource throws here and stops the method
            // before the HTML file is written.
            xsl_report_referencefiles.LoadXml(xsl_ReferenceFiles);
            xsl_report_referencefiles.Save(xsl_filepath_ReferenceFiles);

            //BUILD XSL FOR XML_REPORT_MISSINGREFERENCEFILES
            string xsl_MissingReferenceFiles = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("RefTools.APP.Resources.XSL.RefToolsReport_MissingReferenceFiles.xsl");
            XmlDocument xsl_report_missingreferencefiles = new XmlDocument();
            xsl_report_missingreferencefiles.LoadXml(xsl_MissingReferenceFiles);
            xsl_report_missingreferencefiles.Save(xsl_filepath_MissingReferenceFiles);


            //SAVE THE REPORTS HTM FILE
            string htm_report = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("RefTools.APP.Resources.HTML.RefToolsReports.htm");
            // Written last; GenerateReportsCurrentDesignFile treats the absence of this file as
            // the sign that the reports were not generated.
            BRIVABEX.Helpers.StringHelper.SaveToFile(htm_report, output_filepath);
        }

        #endregion

    }
}
