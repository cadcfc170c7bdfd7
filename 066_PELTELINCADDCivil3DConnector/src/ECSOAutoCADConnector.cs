/*
 * Drives an AutoCAD or Civil 3D desktop session over COM for sheet-set work. A caller either
 * checks for a running instance or launches acad.exe with a profile. A launch polls the running
 * object table until the application object appears. The sheet-set methods then load helper
 * objects inside AutoCAD by ProgID and forward calls to them, doing nothing while no connection is
 * held. Construction registers the instance as the thread's COM message filter and may force the
 * user ShowTabs registry value on. Dispose quits an AutoCAD this object launched and writes the
 * saved ShowTabs value back, unless IsAutoCADAlreadyRunning found a session first.
 */
using PELTELIN.CADD.Civil3D.Core;
using Autodesk.AutoCAD.Interop;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Common.Xml;
using log4net;
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace PELTELIN.CADD.Civil3D.Connector
{
    public class ECSOAutoCADConnector : IMessageFilter, IDisposable
    {
        /// <summary>
        /// Standard ole32 call that installs a message filter for the calling thread's apartment
        /// and returns the previous one; the constructors pass this instance so rejected or pending
        /// calls into AutoCAD go through the IMessageFilter methods below.
        /// </summary>
        [DllImport("ole32.dll")]
        private static extern int CoRegisterMessageFilter(IMessageFilter lpMessageFilter, out IMessageFilter lplpMessageFilter);

        private static readonly ILog connectorLogger = LogManager.GetLogger(typeof(ECSOAutoCADConnector));

        /// <summary>
        /// COM handle to AutoCAD; only the Start methods set it, IsAutoCADAlreadyRunning and
        /// Dispose clear it, and every sheet-set method skips its work while it is null.
        /// </summary>
        AcadApplication autoCADApp;

        string progID = PELTELINAutoCADEnvironment.ProgID;
        /// <summary>
        /// Plain string concatenation, so InstallationDirectory must already end with a path
        /// separator for this to name the executable.
        /// </summary>
        string acadExecutionPath = PELTELINAutoCADEnvironment.InstallationDirectory + "acad.exe";
        string showTabsRegistryPath = PELTELINAutoCADEnvironment.ShowTabsRegistryPath;
        string showTabsKeyName = "ShowTabs";
        /// <summary>
        /// Holds the ShowTabs value read in the one-argument constructor so Dispose can write it
        /// back; it stays empty when the parameterless constructor is used.
        /// </summary>
        string showTabsKeyValue = "";
        string showTabsOn = "1";

        /// <summary>
        /// Set when IsAutoCADAlreadyRunning finds a session and never reset; while true, Dispose
        /// neither quits AutoCAD nor restores ShowTabs.
        /// </summary>
        bool isExistingInstance;

        bool showLayoutTabs;

        public ECSOAutoCADConnector(bool showLayoutTabsIn)
        {
            // Loads log4net settings from the application configuration each time an instance is
            // built.
            log4net.Config.XmlConfigurator.Configure();
            connectorLogger.Debug("Creating new ECSOAutoCADConnector(" + showLayoutTabsIn.ToString() + ").");

            //Debug fields
            connectorLogger.Debug("AutoCAD ProgID = " + progID);
            connectorLogger.Debug("AutoCAD Execution Path = " + acadExecutionPath);
            connectorLogger.Debug("AutoCAD Registry Path = " + showTabsRegistryPath);
            connectorLogger.Debug("ShowTabs Key Name = " + showTabsKeyName);
            connectorLogger.Debug("ShowTabs Key Value = " + showTabsKeyValue);
            connectorLogger.Debug("ShowTabs On = " + showTabsOn);
            // These log lines run before the registry read and the flag assignment further down,
            // so they report the field initializers: an empty key value and false.
            connectorLogger.Debug("Show Layout Tabs = " + showLayoutTabs.ToString());

            IMessageFilter oldFilter;
            // Registration comes before any COM call, so calls that AutoCAD rejects while the
            // Start methods poll it are already retried through this filter.
            CoRegisterMessageFilter(this, out oldFilter);

            // The old value is captured before it may be overwritten below; Dispose writes it back
            // to restore the user's setting.
            showTabsKeyValue = PELTELIN.CADD.Common.Utilities.ReadFromUserRegistry(showTabsRegistryPath, showTabsKeyName);

            showLayoutTabs = showLayoutTabsIn;
            if (showLayoutTabs == true)
            {
                // Forces tab display on for the session by writing showTabsOn, "1".
                PELTELIN.CADD.Common.Utilities.WriteToUserRegistry(showTabsRegistryPath, showTabsKeyName, showTabsOn);
            }
        }

        /// <summary>
        /// Registers the message filter only: no registry value is read or written, and since
        /// showLayoutTabs stays false, Dispose restores nothing.
        /// </summary>
        public ECSOAutoCADConnector()
        {
            log4net.Config.XmlConfigurator.Configure();
            connectorLogger.Debug("Creating new ECSOAutoCADConnector().");

            //Debug fields
            connectorLogger.Debug("AutoCAD ProgID = " + progID);
            connectorLogger.Debug("AutoCAD Execution Path = " + acadExecutionPath);
            connectorLogger.Debug("AutoCAD Registry Path = " + showTabsRegistryPath);
            connectorLogger.Debug("ShowTabs Key Name = " + showTabsKeyName);
            connectorLogger.Debug("ShowTabs Key Value = " + showTabsKeyValue);
            connectorLogger.Debug("ShowTabs On = " + showTabsOn);
            connectorLogger.Debug("Show Layout Tabs = " + showLayoutTabs.ToString());

            IMessageFilter oldFilter;
            CoRegisterMessageFilter(this, out oldFilter);
        }

        public bool IsAutoCADAlreadyRunning()
        {
            bool isRunning = false;

            connectorLogger.Debug("IsAutoCADAlreadyRunning()");
            try
            {
                connectorLogger.Debug("Check for running instance of AutoCAD.");
                // GetActiveObject looks the ProgID up in the running object table and throws
                // COMException when no instance is registered; the catch below discards it and
                // leaves the field null.
                autoCADApp = (AcadApplication)Marshal.GetActiveObject(progID);
            }
            catch (COMException ex)
            {
                string exMessage = ex.Message;
            }

            if (autoCADApp != null)
            {
                connectorLogger.Debug("Running Instance Found!");
                isExistingInstance = true;
                // The reference is dropped right after detection, so a true result does not
                // connect this object; the sheet-set methods stay no-ops until a Start method sets
                // the field.
                autoCADApp = null;
                isRunning = true;
            }
            else
            {
                connectorLogger.Debug("Running Instance Not Found!");
            }

            connectorLogger.Debug("Return: " + isRunning.ToString());
            return isRunning;
        }

        public void StartAutoCADCivil3D()
        {
            Process newProcess = new Process();
            connectorLogger.Debug("StartAutoCADCivil3D()");

            try
            {
                connectorLogger.Debug("Starting AutoCAD Civil 3D.");
                // Start a new instance of AutoCAD using EXE file
                newProcess.StartInfo.FileName = acadExecutionPath;
                // Passes the Civil 3D profile name after /p and suppresses the splash screen with
                // /nologo.
                newProcess.StartInfo.Arguments = " /p " + PELTELINAutoCADEnvironment.Civil3DProfileName + " /nologo ";
                newProcess.Start();
                connectorLogger.Debug("Successfully Started AutoCAD Civil 3D.");

                // Codes to read COM objects
                Stopwatch watch = new Stopwatch();
                watch.Start();
                connectorLogger.Debug("Connecting to Instance of AutoCAD Civil 3D using COM.");
                // Polls until AutoCAD registers itself as a COM server; the loop is skipped
                // entirely if the field is already set from an earlier call.
                while (autoCADApp == null)
                {
                    // 120000 ms is a two-minute limit; the TimeoutException lands in the outer
                    // catch, which kills the launched process.
                    if (watch.ElapsedMilliseconds > 120000)
                    {
                        throw new TimeoutException();
                    }
                    try
                    {
                        autoCADApp = (AcadApplication)Marshal.GetActiveObject(progID);
                    }
                    catch (Exception)
                    {
                        // While the object is not yet registered, pending window messages are
                        // pumped and the lookup is retried at once, with no delay between
                        // attempts.
                        Application.DoEvents();
                    }
                }

                if (autoCADApp != null)
                {
                    connectorLogger.Debug("Successfully Connected to Instance of AutoCAD Civil 3D using COM.");
                    autoCADApp.Visible = true;
                }
            }
            catch (Exception ex)
            {
                // Any failure in the launch, the polling or the Visible call is logged, the
                // process is killed and the error is rethrown wrapped.
                connectorLogger.Error("Failed to Connect to Instance of AutoCAD Civil 3D using COM.", ex);
                connectorLogger.Debug("Closing AutoCAD Civil 3D.");
                newProcess.Kill();
                throw new Exception("Unable to Connect to AutoCAD Civil 3D.", ex);
            }
        }

        /// <summary>
        /// Same launch-and-poll sequence as StartAutoCADCivil3D, differing only in the profile
        /// passed after /p and in the log and error texts.
        /// </summary>
        public void StartAutoCAD()
        {
            Process newProcess = new Process();
            connectorLogger.Debug("StartAutoCAD()");

            try
            {
                connectorLogger.Debug("Starting AutoCAD.");
                // Start a new instance of AutoCAD using EXE file
                newProcess.StartInfo.FileName = acadExecutionPath;
                newProcess.StartInfo.Arguments = " /p " + PELTELINAutoCADEnvironment.AutoCADProfileName + " /nologo ";
                newProcess.Start();
                connectorLogger.Debug("Successfully Started AutoCAD.");

                // Codes to read COM objects
                Stopwatch watch = new Stopwatch();
                watch.Start();
                connectorLogger.Debug("Connecting to Instance of AutoCAD using COM.");
                while (autoCADApp == null)
                {
                    if (watch.ElapsedMilliseconds > 120000)
                    {
                        throw new TimeoutException();
                    }
                    try
                    {
                        autoCADApp = (AcadApplication)Marshal.GetActiveObject(progID);
                    }
                    catch (Exception)
                    {
                        Application.DoEvents();
                    }
                }

                if (autoCADApp != null)
                {
                    connectorLogger.Debug("Successfully Connected to Instance of AutoCAD using COM.");
                    autoCADApp.Visible = true;
                }
            }
            catch (Exception ex)
            {
                connectorLogger.Error("Failed to Connect to Instance of AutoCAD using COM.", ex);
                connectorLogger.Debug("Closing AutoCAD.");
                newProcess.Kill();
                throw new Exception("Unable to Connect to AutoCAD.", ex);
            }
        }

        public bool UpdateSheetSetMasterTemplate(string sheetSetFileName, PELTELIN.CADD.Common.Xml.ProjectPropertiesXmlData projectPropertiesXmlData)
        {
            bool isUpdateSuccessful = false;

            // Returns false without touching AutoCAD when no connection is held.
            if (autoCADApp != null)
            {
                try
                {
                    // GetInterfaceObject asks AutoCAD to create the named COM object inside its
                    // own process; the cast throws if the object lacks the interface, and the
                    // catch wraps that error.
                    dynamic acadInterfaceObject = autoCADApp.GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetDataUpdater");

                    ISheetSetDataUpdater sheetSetDataUpdater = (ISheetSetDataUpdater)acadInterfaceObject;

                    if (sheetSetDataUpdater != null)
                    {
                        isUpdateSuccessful = sheetSetDataUpdater.UpdateSheetSetMasterTemplate(sheetSetFileName, projectPropertiesXmlData);
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception("Unable to Update Master SheetSet Template.", ex);
                }
            }

            return isUpdateSuccessful;
        }

        public bool UpdateDefaultSheetSets(string[] sheetSetFileNames, PELTELIN.CADD.Common.Xml.ProjectPropertiesXmlData projectPropertiesXmlData)
        {
            bool isUpdateSuccessful = false;

            // Unlike the other bridge methods, this one has no try/catch, so COM or cast errors
            // reach the caller unwrapped.
            if (autoCADApp != null)
            {
                dynamic acadInterfaceObject = autoCADApp.GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetDataUpdater");

                ISheetSetDataUpdater sheetSetDataUpdater = (ISheetSetDataUpdater)acadInterfaceObject;

                if (sheetSetDataUpdater != null)
                {
                    isUpdateSuccessful = sheetSetDataUpdater.UpdateDefaultSheetSets(sheetSetFileNames, projectPropertiesXmlData);
                }
            }

            return isUpdateSuccessful;
        }

        public ECSO_ProjectData ExtractProjectDataFromAutoCAD(string projectRoot)
        {
            // This freshly constructed object is returned as is when no connection is held or the
            // extractor is null.
            ECSO_ProjectData projectData = new ECSO_ProjectData();

            connectorLogger.Debug("ExtractProjectDataFromAutoCAD(" + projectRoot + ")");
            if (autoCADApp != null)
            {
                try
                {
                    dynamic acadInterfaceObject = autoCADApp.GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetDataExtractor");

                    ISheetSetDataExtractor sheetSetDataExtractor = (ISheetSetDataExtractor)acadInterfaceObject;

                    if (sheetSetDataExtractor != null)
                    {
                        connectorLogger.Debug("Extracting Project Data from " + projectRoot);
                        projectData = sheetSetDataExtractor.ExtractProjectDataFromAutoCAD(projectRoot);
                    }
                }
                catch (Exception ex)
                {
                    connectorLogger.Error("ERROR: Unable to Extract SheetSet Data.", ex);
                    throw new Exception("Unable to Extract SheetSet Data.", ex);
                }
            }

            connectorLogger.Debug("Returning Project Data.");
            return projectData;
        }

        public ECSO_PlotErrorData PlotFiles(ECSO_PlotData plotFileData, bool userPrompt)
        {
            ECSO_PlotErrorData plotFileError = new ECSO_PlotErrorData();

            connectorLogger.Debug("PlotFiles()");
            // These logs dereference plotFileData before the connection check, so a null argument
            // throws here even when AutoCAD is not connected.
            connectorLogger.Debug("Media Name = " + plotFileData.MediaName);
            connectorLogger.Debug("Plot Device Name = " + plotFileData.PlotDeviceName);
            connectorLogger.Debug("Number of SheetSets to Plot = " + plotFileData.PlotSheetSetFileDataList.Count.ToString());
            if (autoCADApp != null)
            {
                try
                {
                    dynamic acadInterfaceObject = autoCADApp.GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetPublisher");

                    ISheetSetPublisher sheetSetPublisher = (ISheetSetPublisher)acadInterfaceObject;

                    if (sheetSetPublisher != null)
                    {
                        connectorLogger.Debug("Plotting Selected Sheets.");
                        autoCADApp.ActiveDocument.SendCommand("");
                        // The publisher's result replaces the empty default; userPrompt is passed
                        // through unchanged.
                        plotFileError = sheetSetPublisher.PlotFiles(plotFileData, userPrompt);
                    }
                }
                catch (Exception ex)
                {
                    connectorLogger.Error("ERROR: Unable to Plot Files.", ex);
                    throw new Exception("Unable to Plot Files.", ex);
                }
            }

            // The count comes from whichever object is returned, which is the default one when
            // nothing was plotted.
            connectorLogger.Debug("Returning Plot Error Data. There where \"" + plotFileError.PlotSheetErrorDataList.Count.ToString() + "\" Plotting Errors Found.");
            return plotFileError;
        }

        public void CycleLayouts(string drawingFilePath)
        {
            if (autoCADApp != null)
            {
                try
                {
                    // Uses the same publisher object as PlotFiles; errors are wrapped with the
                    // bare message "Error:" and are not logged.
                    dynamic acadInterfaceObject = autoCADApp.GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetPublisher");

                    ISheetSetPublisher sheetSetPublisher = (ISheetSetPublisher)acadInterfaceObject;

                    if (sheetSetPublisher != null)
                    {
                        sheetSetPublisher.CycleLayouts(drawingFilePath);
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception("Error:", ex);
                }
            }
        }

        public void SaveSheetSubsetChanges(ECSO_ProjectData projectData)
        {
            // String concatenation calls projectData's ToString, and a null argument yields an
            // empty name instead of failing here.
            connectorLogger.Debug("SaveSheetSubsetChanges(" + projectData + ")");
            if (autoCADApp != null)
            {
                try
                {
                    dynamic acadInterfaceObject = autoCADApp.GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetDataUpdater");

                    ISheetSetDataUpdater sheetSetDataUpdater = (ISheetSetDataUpdater)acadInterfaceObject;

                    if (sheetSetDataUpdater != null)
                    {
                        connectorLogger.Debug("Updating Sheet Subset Changes, moving Sheets from one Subset to another.");
                        sheetSetDataUpdater.SaveSheetSubsetChanges(projectData);
                    }
                }
                catch (Exception ex)
                {
                    connectorLogger.Error("ERROR: Unable to Update Sheet Subset Changes.", ex);
                    throw new Exception("Unable to Update Sheet Subset Changes.", ex);
                }
            }
        }

        /// <summary>
        /// Uses the same updater object as SaveSheetSubsetChanges but calls the method that saves
        /// sheet property edits rather than moving sheets between subsets.
        /// </summary>
        public void SaveSheetDataChanges(ECSO_ProjectData projectData)
        {
            connectorLogger.Debug("SaveSheetDataChanges(" + projectData + ")");
            if (autoCADApp != null)
            {
                try
                {
                    dynamic acadInterfaceObject = autoCADApp.GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetDataUpdater");

                    ISheetSetDataUpdater sheetSetDataUpdater = (ISheetSetDataUpdater)acadInterfaceObject;

                    if (sheetSetDataUpdater != null)
                    {
                        connectorLogger.Debug("Save SheetSet Changes, saving changes to Sheet properties.");
                        sheetSetDataUpdater.SaveSheetDataChanges(projectData);
                    }
                }
                catch (Exception ex)
                {
                    connectorLogger.Error("ERROR: Unable to Save SheetSet Changes.", ex);
                    throw new Exception("Unable to Save SheetSet Changes.", ex);
                }
            }
        }

        #region IMessageFilter Members

        /// <summary>
        /// 0 is SERVERCALL_ISHANDLED, so every incoming call to this thread is accepted.
        /// </summary>
        int IMessageFilter.HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo)
        {
            return 0;
        }

        /// <summary>
        /// 1 is PENDINGMSG_WAITNOPROCESS: while an outgoing call is pending, COM keeps waiting and
        /// leaves the arriving message queued.
        /// </summary>
        int IMessageFilter.MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType)
        {
            return 1;
        }

        /// <summary>
        /// A return value of 100 or more tells COM to wait that many milliseconds and retry, so a
        /// call that a busy AutoCAD rejects is retried every second, with no limit here, instead of
        /// failing.
        /// </summary>
        int IMessageFilter.RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType)
        {
            return 1000;
        }

        #endregion

        #region IDisposable Implementation

        /// <summary>
        /// The finalizer runs the same cleanup as Dispose, so a connector that is never disposed
        /// still quits a launched AutoCAD when it is collected.
        /// </summary>
        ~ECSOAutoCADConnector()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            // Suppressing finalization stops the cleanup from running again from the finalizer
            // after an explicit Dispose.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Both the Dispose call and the finalizer run the same cleanup; the disposing argument
        /// changes nothing.
        /// </summary>
        private void Dispose(bool disposing)
        {
            try
            {

                // Cleanup only touches a session this object did not find already running; after
                // IsAutoCADAlreadyRunning returned true, AutoCAD stays open and ShowTabs is not
                // restored.
                if (isExistingInstance == false)
                {
                    if (autoCADApp != null)
                    {
                        // Closes the AutoCAD started by a Start method; clearing the field makes a
                        // later call skip this step.
                        autoCADApp.Quit();
                        autoCADApp = null;
                    }

                    if (showLayoutTabs == true)
                    {
                        // Writes back the value captured in the constructor; this runs again on
                        // every Dispose call because the flag is never cleared.
                        PELTELIN.CADD.Common.Utilities.WriteToUserRegistry(showTabsRegistryPath, showTabsKeyName, showTabsKeyValue);
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors from quitting or from the registry write are caught and discarded, so
                // neither Dispose nor the finalizer throws.
                string exMessage = ex.Message;
            }
        }

        #endregion

    }
}
