/*
 * Builds a sheet index XML for one design file by driving MicroStation through App.SendMessage,
 * with timers that poll for completion. Create resolves the index output path, removes any old
 * index, creates a temporary design file, asks MicroStation to open it and starts a 100 ms timer.
 * OpenTempDgnTimer_Tick waits for that open, loads configuration, initializes the batch startup
 * and requests the real design file, then starts a second timer. OpenDgnTimer_Tick waits for the
 * real file, processes it, saves the index and a log copy, then ends the run. Both timer handlers
 * and the failure path in Create end in ProcessingFinished, which closes MicroStation and exits
 * the application.
 */
namespace BRIVABEX.SheetInfo.Methods._Process {
    #region Using Directives
    using System;
    using System.IO;
    using System.Xml;
    using Timer = System.Windows.Forms.Timer;
    using BRIVABEX.Helpers;
    #endregion
    /// <summary>
    /// Creates a sheet index for a single design file.
    /// </summary>
    class SingleDesignFileIndex {
        #region Member Variables
        internal Application App;
        internal string DgnFilePath                     = "";
        internal string IndexFilePath                   = "";
        internal XmlNode LogNode;
        internal Timer OpenTempDgnTimer;
        internal Timer OpenDgnTimer;
        /// <summary>
        /// Shared by both timers as the count of empty polling replies; it is reset to zero before
        /// each timer starts.
        /// </summary>
        internal int FailCount;
        #endregion
        #region Constructor
        internal
        SingleDesignFileIndex(Application app) {
            App = app;
        } // SingleDesignFileIndex()
        #endregion
        #region Create Method
        /// <summary>
        /// Create a sheet index from a specified design file.
        /// </summary>
        /// <param name="dgn_path">The specified design file.</param>
        internal void Create(string dgn_path) {
            try {
                DgnFilePath = dgn_path;
                App.InitializeTempFolder(false);
                App.SheetInfo.SetProjectPaths(DgnFilePath);
                App.CreateStartupLog();
                LogNode = App.AppendLogEntryNode("CreateSingleDesignFileIndex", true);
                if (!File.Exists(DgnFilePath)) {
                    throw new Exception("Design file not found: " + DgnFilePath);
                }
                // An empty or blank on-load parameter falls back to the design path plus ".xml",
                // so "a.dgn" gives "a.dgn.xml".
                IndexFilePath = App.SendMessage("GetOnLoadParameter");
                IndexFilePath = IndexFilePath.Trim();
                if (IndexFilePath == "") {
                    IndexFilePath = DgnFilePath + ".xml";
                }
                if (File.Exists(IndexFilePath)) {
                    App.AppendLogEntry(LogNode, "Delete existing index file.", IndexFilePath);
                    File.Delete(IndexFilePath);
                }
                if (!App.CreateTemporaryDesignFile(LogNode)) {
                    throw new Exception("Unable to create temporary design file.");
                }
                // A non-empty reply is treated as error text, not as a status.
                string errors = App.SendMessage("OpenMicroStationDesignFile:" + App.TempDgnFilePath);

                if (errors != "") {
                    throw new Exception(errors);
                }
                // The open request only starts the load, so completion is polled every 100 ms from
                // the Tick handler.
                FailCount = 0;
                OpenTempDgnTimer = new Timer();
                OpenTempDgnTimer.Interval = 100;
                OpenTempDgnTimer.Tick += new EventHandler(OpenTempDgnTimer_Tick);
                OpenTempDgnTimer.Start();
            } catch (Exception ex) {
                // Stopping the timer here keeps a started timer from ticking after
                // ProcessingFinished has begun shutting down.
                try { if (OpenTempDgnTimer != null) { OpenTempDgnTimer.Stop(); } } catch { }
                App.AppendLogEntry(LogNode, "Exception occurred.", ex.Message);
                ProcessingFinished();
            }
        } // Create()
        #endregion
        #region OpenTempDgnTimer_Tick() Method
        private void OpenTempDgnTimer_Tick(Object sender, EventArgs e) {
            // NOTE:  There seems to be a problem using the OnTasksCompleted Event while
            //  opening an MsAddin from Viewer.XSL, so this timer calls SendMessage every
            //  1/10 second until it returns true.  This checks whether a design file is
            //  open in MicroStation.

            OpenTempDgnTimer.Stop();

            // The timer was stopped first so that no further tick fires while this one runs; it is
            // restarted only when polling must continue.
            try {
                string result = App.SendMessage("OpenMicroStationDesignFile_Finished");

                // An empty reply counts as a failure, and the 51st in a row throws. "False" means
                // the open is still in progress, restarts the timer and is not counted. Any other
                // reply means the file is open.
                if (result == "") {
                    ++FailCount;
                    if (FailCount <= 50) {
                        OpenTempDgnTimer.Start();
                    } else {
                        throw new Exception("Unable to open temporary design file.");
                    }
                } else if (result == "False") {
                    OpenTempDgnTimer.Start();
                } else {
                    App.AppendLogEntry(LogNode, "Opened temporary design file.");
                    // A configuration load failure is only logged, and processing continues.
                    string error_msg = App.SendMessage("LoadPeltelinConfig:" + DgnFilePath);
                    if (error_msg == "") {
                        App.AppendLogEntry(LogNode, "Loaded PeltelinConfig.");
                    } else {
                        App.AppendLogEntry(LogNode, "Unable to load PeltelinConfig.", error_msg);
                    }
                    // The startup step receives the mode "single", the index path and the design
                    // path before the real design file is requested.
                    App.Process.CMBATCH_STARTUP.Initialize("single", IndexFilePath, DgnFilePath);
                    App.AppendLogEntry(LogNode, "Process design file.", DgnFilePath);
                    string errors2 = App.SendMessage("OpenMicroStationDesignFile:" + DgnFilePath);
                    if (errors2 != "") {
                        throw new Exception(errors2);
                    }
                    FailCount = 0;
                    OpenDgnTimer = new Timer();
                    OpenDgnTimer.Interval = 100;
                    OpenDgnTimer.Tick += new EventHandler(OpenDgnTimer_Tick);
                    OpenDgnTimer.Start();
                }
            } catch (Exception ex) {
                // OpenTempDgnTimer is already stopped at this point, so only the second timer may
                // still need stopping.
                try { if (OpenDgnTimer != null) { OpenDgnTimer.Stop(); } } catch { }
                App.AppendLogEntry(LogNode, "Exception occurred.", ex.Message);
                ProcessingFinished();
            }
        } // OpenTempDgnTimer_Tick()
        #endregion
        #region OpenDgnTimer_Tick() Method
        private void OpenDgnTimer_Tick(Object sender, EventArgs e) {
            OpenDgnTimer.Stop();
            try {
                // The polling rules match the temporary-file handler: at most 50 empty replies,
                // and "False" keeps waiting without being counted.
                string result = App.SendMessage("OpenMicroStationDesignFile_Finished");
                if (result == "") {
                    ++FailCount;
                    if (FailCount <= 50) {
                        OpenDgnTimer.Start();
                        // Returning skips ProcessingFinished below, so the application stays alive
                        // until a later tick.
                        return;
                    } else {
                        throw new Exception("Unable to open design file: " + DgnFilePath);
                    }
                } else if (result == "False") {
                    OpenDgnTimer.Start();
                    return;
                } else {
                    App.Process.CMBATCH_PROCESS.EnteredNewDesignFile(DgnFilePath);
                    // A primary component is applied to the index only when a project index file
                    // exists.
                    if (File.Exists(App.ProjectIndexPath)) {
                        App.AppendLogEntry(LogNode, "Load project index to extract primary component.", App.ProjectIndexPath);
                        int pid = App.Index.PrimaryComponents.DeterminePrimaryComponent(App.ProjectIndexPath);
                        App.Index.PrimaryComponents.ApplyPrimaryComponent(App.Index.IndexXmlDoc, pid);
                    }
                    App.AppendLogEntry(LogNode, "Save single design file index.", App.Index.IndexFullPath);
                    App.Index.IndexXmlDoc.Save(App.Index.IndexFullPath);
                    App.AppendLogEntry(LogNode, "Create SingleDesignFileIndexLog.xml.");
                    CreateSingleDesignFileIndexLog();
                }
            } catch (Exception ex) {
                // Any failure in processing, saving or logging is recorded, and execution still
                // reaches ProcessingFinished below.
                App.AppendLogEntry(LogNode, "Exception occurred.  " + ex.Message);
            }
            // The timer was not restarted on this path, so the run ends here whether it succeeded
            // or failed.
            ProcessingFinished();
        } // OpenDgnTimer_Tick()
        #endregion
        #region ProcessingFinished() Method
        /// <summary>
        /// Log entry, MicroStation shutdown and application exit run in this order, so the final
        /// entry is appended before the process ends.
        /// </summary>
        private void ProcessingFinished() {
            App.AppendLogEntry(LogNode, "Finished.  End process.");
            App.CloseMicroStation();
            App.ExitApplication();
        } // ProcessingFinished()
        #endregion
        #region CreateSingleDesignFileIndexLog() Method
        /// <summary>
        /// Create a log file that records the design file and its index.
        /// </summary>
        private void CreateSingleDesignFileIndexLog() {
            try {
                // Failure to create the folder is ignored. If the folder is missing, the Save at
                // the end of this method throws instead, and the caller's catch logs that error.
                Directory.CreateDirectory(App.LogFolderPath);
            } catch { }
            string template = AssemblyHelper.GetEmbeddedResource(
                "BRIVABEX.SheetInfo.XmlTemplates.Logging.SingleDesignFileIndexLog.xml");
            // The folder path is joined by plain concatenation, so it must already end with a path
            // separator.
            string log_path = App.LogFolderPath + "SingleDesignFileIndexLog.xml";
            XmlDocument xdoc = new XmlDocument();
            xdoc.LoadXml(template);
            XmlHelper.SetAttributeValue(xdoc, "/SingleDesignFileIndexLog", "create_time",
                DateTime.Now.ToString("G"));
            string xpath = "/SingleDesignFileIndexLog/DgnPath";
            // The DgnPath element records the path MicroStation reports as current, not
            // DgnFilePath.
            string current_dgn = App.SendMessage("GetCurrentDesignFilePath");
            XmlHelper.SetInnerText(xdoc, xpath, current_dgn);
            xpath = "/SingleDesignFileIndexLog/Index";
            XmlHelper.SetAttributeValue(xdoc, xpath, "path", App.Index.IndexFullPath);
            xpath = "/SingleDesignFileIndexLog/Index";
            XmlNode index_node = xdoc.SelectSingleNode(xpath);
            // The whole index document's content is copied into the Index element, so the log
            // holds a full copy of the saved index.
            index_node.InnerXml = App.Index.IndexXmlDoc.InnerXml;
            xdoc.Save(log_path);
        } // CreateSingleDesignFileIndexLog()
        #endregion
    } // class SingleDesignFileIndex
} // namespace BRIVABEX.SheetInfo.Methods._Process
