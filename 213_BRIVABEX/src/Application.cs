/*
 * Acts as the central hub of the add-in's process: it holds shared state, talks to the host
 * through a string message channel, owns the forms, and keeps the temp folder and logs. The
 * constructor publishes the object as Application.Instance. AddIn must be assigned before Startup,
 * which opens the Messaging channel and asks the host for paths, version and the startup command.
 * Startup then builds the helper objects and prepares a dated per-user temp folder, the project
 * paths, the XML logs and the debug mode, in that order. Last, it either runs the startup command
 * or builds the main form. Later, other code calls back here for logging, messages to the host,
 * path conversion, seed-file lookup and message boxes centred on the main form.
 */
using System;
using System.IO;
using System.Data;
using System.Drawing;
using System.Xml;
using System.Windows.Forms;
using Microsoft.Win32;

using Bentley.Interop.MicroStationDGN;

using BRIVABEX;
using BRIVABEX.SheetInfo;
using BRIVABEX.SheetInfo.Forms;
using BRIVABEX.SheetInfo.Methods;
using BRIVABEX.Dialogs.MessageBoxEx;
using BRIVABEX.Dialogs.WorkingDialog;
using BRIVABEX.Helpers;
using BRIVABEX.Versioning;


namespace BRIVABEX
{
    /// <summary>
    /// Shared state and services for the add-in. Each construction overwrites the static Instance,
    /// so the last Application created is the one other code reaches. AddIn is dereferenced by
    /// Startup and ExitInstance, so it must be set before either runs.
    /// </summary>
    internal class Application
    {
        // =========================================================================
        // Instance static property.
        // Be sure the Instance property is set in the constructor.

        internal static Application Instance = null;


        // =========================================================================
        // Properties

        internal AddInMain AddIn = null;

        /// <summary>
        /// 0 or below is off. 1 shows each Debug message in a message box. 2 appends each message
        /// to Debug2.txt in TempFolderPath. Any positive value also makes LoadMainForm first place
        /// the form at 0,0 instead of off screen, and makes Startup emit its loading dump.
        /// InitializeDebugging reads it from PELTELIN_SHEETINFO_DEBUG.
        /// </summary>
        internal int DebugMode = 0;
        /// <summary>
        /// LoadMainForm sets this whenever its try block completes, including calls where MainForm
        /// already existed.
        /// </summary>
        internal bool UILoaded = false;      // Are the forms loaded?

        /// <summary>
        /// Stays null until Startup creates it. While it is null, RunMessage and SendMessage return
        /// "" and PostMessage does nothing, so calls made before Startup get empty replies instead
        /// of throwing.
        /// </summary>
        internal ApplicationMessages Messaging = null;

        /// <summary>
        /// Startup constructs Settings after the other helpers. CreateStartupLog reads its DocPath,
        /// SiteSettingsPath and ProjectSettingsPath, so Settings must exist before the startup log
        /// is written.
        /// </summary>
        internal ApplicationSettings Settings = null;


        // Functional classes
        #region Functional classes

        internal SheetInfo.Methods.SheetInfo SheetInfo = null;
        /// <summary>
        /// These helpers, like SheetInfo above, stay null until Startup creates them, and each one
        /// receives this instance. Renumbering and Revisions are built first; Settings is built
        /// after all of them.
        /// </summary>
        internal SheetInfo.Methods.Index Index = null;
        internal SheetInfo.Methods.Navigator Navigator = null;
        internal SheetInfo.Methods.Process Process = null;
        internal SheetInfo.Methods.LaunchProcess LaunchProcess = null;
        internal SheetInfo.Methods.Renumbering Renumbering = null;
        internal SheetInfo.Methods.Revisions Revisions = null;

        #endregion // Functional classes


        // Forms
        #region Forms

        internal SheetNavigator MainForm = null;
        internal bool MainFormInitialized = false;

        /// <summary>
        /// ExitInstance closes the help form if one is assigned.
        /// </summary>
        internal HelpDialog HelpForm = null;
        /// <summary>
        /// Only one child form is tracked at a time. ShowChildForm sets it without closing any
        /// earlier one, ChildFormClosed clears it, and MainFormActivated hands focus to it while it
        /// is visible.
        /// </summary>
        internal Form ChildForm = null;
        /// <summary>
        /// Non-null only while ShowMessageBox is building or showing a box; it is cleared again
        /// before that method returns. ChildFormActivated uses it to move focus onto an open box.
        /// </summary>
        internal MessageBoxEx MessageBoxEx = null;
        internal WorkingDialogThreadWrapper WorkingDialog = null;

        #endregion


        // Miscellaneous properties & paths
        #region Miscellaneous properties & paths

        internal string AssemblyLocation = "";     // assembly location
        internal string AssemblyFolderPath = "";
        /// <summary>
        /// Startup fills MdlFullPath, DllFullPath, MicroStationVersion and StartupCommand from the
        /// host's replies, which are "" if Messaging is missing. CreateStartupLog records them.
        /// </summary>
        internal string MdlFullPath = "";
        internal string DllFullPath = "";
        /// <summary>
        /// Exactly "?DIALOG" selects interface mode and loads the main form. Any other value,
        /// including "", sets RunningInHiddenMode. A value starting with
        /// "CreateSingleDesignFileIndex:" also skips the temp, log and debug setup in Startup.
        /// </summary>
        internal string StartupCommand = "";
        internal string MicroStationVersion = "";

        /// <summary>
        /// Once set, it always ends with a separator, because GetUniqueFolderPath and
        /// InitializeTempFolderForSingleDesignFileIndex both append one. Callers rely on this when
        /// they append file names directly, as in TempFolderPath + "Debug2.txt".
        /// </summary>
        internal string TempFolderPath = "";
        /// <summary>
        /// Filled by InitializeTempFolder from the expanded PELTELIN_SHEETINFO_TEMP_DIR and
        /// CMBATCH_TEMP_DIR values returned by the host.
        /// </summary>
        internal string HostTempFolderPath = "";
        internal string CMBatchTempFolderPath = "";

        // project folder paths
        internal string LogFolderPath = "";
        /// <summary>
        /// ProjectFolderPath and ComponentFolderName are written into the startup log. Startup
        /// calls SheetInfo.SetProjectPaths before CreateStartupLog, so whatever that call assigns
        /// is what gets recorded.
        /// </summary>
        internal string ProjectFolderPath = "";
        internal string ProjectIndexPath = "";
        internal string ComponentFolderName = "";
        internal string ComponentIndexPath = "";
        /// <summary>
        /// Derived from LogFolderPath: ApplicationLog_Process.xml in hidden mode, otherwise
        /// ApplicationLog.xml. The whole LoggingDoc is saved here after every node or entry is
        /// appended.
        /// </summary>
        internal string LoggingDocFullPath = "";

        /// <summary>
        /// CreateTemporaryDesignFile sets this to TempFolderPath + "SheetInfo.temp.dgn" before
        /// trying to find or copy the seed.
        /// </summary>
        internal string TempDgnFilePath = "";
        /// <summary>
        /// Reset to "" at the start of SetSeedDgnFilePath. It holds a path only after that method
        /// found an existing file.
        /// </summary>
        internal string SeedDgnFilePath = "";

        /// <summary>
        /// CreateStartupLog copies the inner XML of its /SheetInfoSettingsMetaData node into the
        /// startup log. If it is null, the resulting exception is caught there, shown as a plain
        /// message, and the startup log is not saved.
        /// </summary>
        internal XmlDocument SettingsMetaData = null;

        internal string Logging_LoadingTime = "";


        #endregion // Miscellaneous properties & paths


        // Index flags & data
        #region Index flags & data

        internal bool ProjectIndexLoaded = false;
        internal bool ComponentIndexLoaded = false;

        #endregion // Index flags & data


        // navigator data set
        internal DataSet NavigatorDataSet = null;


        // logging
        #region Logging

        internal XmlDocument LoggingDoc = null;
        /// <summary>
        /// Acts as the cursor for new log nodes. AppendLogEntryNode moves it down to each procedure
        /// node it creates, and AppendLogEntry moves it to any non-null node it is given. New
        /// entries therefore nest under the most recent procedure until a root-level node is
        /// requested.
        /// </summary>
        internal XmlNode LoggingNode = null;
        /// <summary>
        /// OpenLogFile opens it, overwriting SheetInfoLog.txt. WriteToLog and CloseLogFile do
        /// nothing while it is null.
        /// </summary>
        private StreamWriter LogFileWriter = null;

        #endregion // Logging


        // status flags
        #region Status

        internal bool CMBATCH_INITIALIZED = false;
        /// <summary>
        /// Set by Startup whenever StartupCommand is not "?DIALOG". It picks the _Process log file
        /// names, suppresses temp-folder error dialogs, and makes ExitInstance return before
        /// queuing the unload keyin.
        /// </summary>
        internal bool RunningInHiddenMode = false;
        /// <summary>
        /// HideMainForm stores the form's on-screen position here and ShowMainForm moves the form
        /// back to it. It stays at 0,0 until the first hide.
        /// </summary>
        internal Point SavedMainFormLocation = new Point(0, 0);


        #endregion // Status


        // =========================================================================
        // Command Methods

        #region Command Methods

        internal void UnloadMdlApp()
        {
            // Any exception from queuing the keyin is swallowed, so this method never throws.
            try
            {
                AddInMain.ComApp.CadInputQueue.SendKeyin("MDL UNLOAD SHEETINFO");
            }
            catch
            {
            }
        }

        #endregion // Command Methods


        // =========================================================================
        // Constructor

        internal Application()
        {
            // This is necessary so that the Instance is available from
            // within this class.

            Application.Instance = this;
        }


        // =========================================================================
        // Exit Methods

        /// <summary>
        /// The navigator view's names for the main form's place and the end of the program (declared nowhere in the
        /// add-in; 212's exe half holds them): the form is moved off screen while a design file opens and put back.
        /// </summary>
        internal System.Drawing.Point MainFormLocation;

        /// <summary>
        /// Writes MainFormLocation, a separate field from the SavedMainFormLocation used by
        /// HideMainForm and ShowMainForm. Nothing happens when no main form exists.
        /// </summary>
        internal void SaveMainFormLocation()
        {
            if (MainForm != null) MainFormLocation = MainForm.Location;
        }

        /// <summary>
        /// Only delegates to ExitInstance.
        /// </summary>
        internal void ExitApplication()
        {
            ExitInstance();
        }

        /// <summary>
        /// Closes the help, child and main forms, then unloads through a keyin unless the process
        /// runs as an init app or in hidden mode. AddIn must be non-null because its flags are read
        /// here.
        /// </summary>
        internal void ExitInstance()
        {
            if (HelpForm != null)
            {
                HelpForm.Close();
            }

            if (ChildForm != null)
            {
                ChildForm.Close();
            }

            if (MainForm != null)
            {
                // AllowClose is raised just before Close, so this close goes through as one
                // requested by the application.
                MainForm.AllowClose = true;
                MainForm.Close();
            }

            // if exe has been running in other modes (initapp, CreateSingleDesignFileIndex), then don't unload the mdl
            if (AddIn.RunningAsInitApp || RunningInHiddenMode)
            {
                return;
            }

            // UnloadAllowed is raised before the keyin is queued, and only on this path; the two
            // early-return modes leave the add-in loaded.
            AddIn.UnloadAllowed = true;
            AddInMain.ComApp.CadInputQueue.SendKeyin("MDL UNLOAD SHEETINFO.NET");
        }

        internal void ExitMicroStation()
        {
            // Quits the host application through COM and does no form or log cleanup first.
            AddInMain.ComApp.Quit();
        }

        /// <summary>
        /// The order of steps matters. Messaging must exist before any SendMessage. The helpers
        /// must exist before SetProjectPaths. The temp folder must come before the startup log,
        /// because LogFolderPath and LoggingDocFullPath are derived from TempFolderPath. Debugging
        /// is set up last, so DebugMode is still 0 during the earlier steps.
        /// </summary>
        internal void Startup()
        {
            // Reads AddIn.MessagingHandle, so AddIn must be assigned before Startup is called.
            Messaging = new ApplicationMessages(this, AddIn.MessagingHandle);

            MdlFullPath = this.SendMessage("GetMdlFullPath");
            DllFullPath = this.SendMessage("GetDllFullPath");
            MicroStationVersion = this.SendMessage("GetMicroStationVersion");
            StartupCommand = this.SendMessage("GetStartupCommand");

            // Only the exact text "?DIALOG" counts as interface mode. An empty startup command
            // also sets hidden mode, even though nothing is run for it below.
            if (StartupCommand != "?DIALOG")
            {
                RunningInHiddenMode = true;
            }


            // initialize subordinate classes
            Renumbering = new Renumbering(this);
            Revisions = new Revisions(this);
            SheetInfo = new BRIVABEX.SheetInfo.Methods.SheetInfo(this);
            Index = new BRIVABEX.SheetInfo.Methods.Index(this);
            LaunchProcess = new BRIVABEX.SheetInfo.Methods.LaunchProcess(this);
            Navigator = new BRIVABEX.SheetInfo.Methods.Navigator(this);
            Process = new BRIVABEX.SheetInfo.Methods.Process(this);
            Settings = new ApplicationSettings(this);

            // For the single-design-file index command, this block is skipped, so that command
            // runs with DebugMode 0 and with TempFolderPath, the log paths and LoggingDoc still at
            // their defaults unless it sets them itself.
            if (!StartupCommand.StartsWith("CreateSingleDesignFileIndex:"))
            {
                // Passing !RunningInHiddenMode means temp-folder error dialogs appear only in
                // interface mode. In both modes a failure still throws out of Startup.
                InitializeTempFolder(!this.RunningInHiddenMode);
                SheetInfo.SetProjectPaths();
                // Runs after SetProjectPaths so the log can record ProjectFolderPath and
                // ComponentFolderName. It also replaces any LoggingDoc loaded by
                // InitializeTempFolder with a fresh document.
                CreateStartupLog();

                // Runs after the temp folder exists, because mode 2 deletes Debug2.txt from
                // TempFolderPath.
                InitializeDebugging();
                if (this.DebugMode > 0)
                {
                    string dump = "EXE Loading...\n\n" + this.AssemblyLocation + "\n" + Settings.DocPath;
                    dump += ("\n\nTemp Folder=" + this.TempFolderPath);
                    dump += ("\nStartup Command=" + this.StartupCommand);
                    this.Debug(dump);
                }
            }

            // An empty command does nothing more. Any other non-dialog command goes to RunMessage,
            // and "?DIALOG" builds the navigator form.
            if (StartupCommand != "")
            {
                if (StartupCommand != "?DIALOG")
                {
                    // Runs the command received at startup.
                    this.RunMessage(StartupCommand);
                }
                else
                {
                    LoadMainForm();
                }
            }
            
        }

        // ===================================================================================
        // UI

        internal bool OpenDesignFile(string filepath, bool read_only)
        {
            // Any reply other than exactly "True", including "" when Messaging is null, returns
            // false before the level filter is touched.
            string is_design_file = this.SendMessage("IsDesignFile:" + filepath);
            if (is_design_file != "True")
            {
                return false;
            }

            // The expanded PELTELIN_LEVELFILTER value is saved and the variable is set to 0 while
            // the file opens. The saved text is written back afterwards whether the open succeeded
            // or threw, because the catch below swallows the exception.
            string filter_value = SendMessage("ExpandConfigValue:PELTELIN_LEVELFILTER");
            SendMessage("SetConfigValue:PELTELIN_LEVELFILTER=0");

            DesignFile opened_file = null;
            try
            {
                // A V7 file is upgraded to V8 as it opens. A read_only of true asks the host for a
                // read-only open.
                opened_file = AddInMain.ComApp.OpenDesignFile(filepath, read_only, MsdV7Action.msdV7ActionUpgradeToV8);
            }
            catch
            {
            }

            SendMessage("SetConfigValue:PELTELIN_LEVELFILTER=" + filter_value);

            // Returns true only when the COM call handed back a DesignFile object.
            if (opened_file != null)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Builds, shows and places the navigator only when MainForm is null; later calls only set
        /// UILoaded. A new root-level log node is started for each call, and any exception is shown
        /// in an exception box.
        /// </summary>
        internal void LoadMainForm()
        {
            XmlNode load_node = this.AppendLogEntryNode("Application.LoadMainForm", true);

            try
            {
                if (MainForm == null)
                {
                    MainForm = new SheetNavigator(this);

                    // Without debugging, the form sits at -1000,-1000, out of view, while
                    // Initialize and Show run. With DebugMode above 0 it sits at 0,0 so it can be
                    // watched.
                    if (DebugMode <= 0)
                    {
                        MainForm.SetDesktopLocation(-1000, -1000);
                    }
                    else
                    {
                        MainForm.SetDesktopLocation(0, 0);
                    }

                    this.AppendLogEntry(load_node, "MainForm.Location[pre]=" + MainForm.Location.ToString());

                    // Selects the tab at index 1 (the second tab) before Initialize runs.
                    MainForm.tabControl1.SelectedIndex = 1;

                    Debug("Load Sheet Navigator...");
                    MainForm.Initialize();

                    Debug("Show Sheet Navigator...");
                    MainForm.Show();
                    // The form's window handle is passed to the host as decimal text once the form
                    // has been shown.
                    SendMessage("SetAppWindowOwned:" + MainForm.Handle.ToString());


                    // The host replies with "x,y". If the reply is empty, has fewer than two parts
                    // or does not parse, both values stay 0, and the form lands at 200,100.
                    int ustation_x = 0;
                    int ustation_y = 0;
                    try
                    {
                        string location = SendMessage("GetAppWindowLocation");
                        string[] parms = location.Split(',');
                        ustation_x = int.Parse(parms[0]);
                        ustation_y = int.Parse(parms[1]);
                    }
                    catch
                    {
                    }

                    // The form is offset 200 right and 100 down from the host window; for example,
                    // a reply of "120,40" places it at 320,140.
                    int new_x = ustation_x + 200;
                    int new_y = ustation_y + 100;
                    MainForm.SetDesktopLocation(new_x, new_y);

                    SendMessage("SetFocus:" + MainForm.Handle.ToString());

                    this.AppendLogEntry(load_node, "MainForm.Location[post]=" + MainForm.Location.ToString());

                    if (this.DebugMode > 0)
                    {
                        string dump = "Sheet Navigator should now be visible.\n\nLocation=";
                        dump += (MainForm.Location.X.ToString() + "," + MainForm.Location.Y.ToString());
                        this.Debug(dump);
                    }
                }

                // Also reached when MainForm already existed. It is not reached when an exception
                // was thrown above.
                this.UILoaded = true;
            }
            catch (Exception ex)
            {
                ShowExceptionBox(ex);
            }
        }

        // create log files : StartupLog.xml & ApplicationLog.xml
        internal void CreateStartupLog()
        {
            // make sure the log folder exists
            try
            {
                // A failure here is ignored; the save below then fails and is reported by that
                // block's catch.
                Directory.CreateDirectory(LogFolderPath);
            }
            catch
            {

            }

            // load the StartupLog.xml template into doc

            try
            {
                string template = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.Logging.StartupLog.xml");
                // LogFolderPath already ends with "Logs\", so the file name is appended directly.
                // Each mode overwrites its own startup log on every run.
                string fullpath = this.LogFolderPath;
                if (this.RunningInHiddenMode)
                {
                    fullpath += "StartupLog_Process.xml";
                }
                else
                {
                    fullpath += "StartupLog_Interface.xml";
                }

                XmlDocument doc = new XmlDocument();
                doc.LoadXml(template);

                // The "G" format gives the general short date and long time in the current
                // culture.
                XmlHelper.SetAttributeValue(doc, "/StartupLog", "create_time", DateTime.Now.ToString("G"));

                string xpath = "/StartupLog/Description";
                string text = "Sheet Navigator ";
                if (RunningInHiddenMode == true)
                {
                    text += "[Process Mode] - Hide main form";
                }
                else
                {
                    text += "[Interface Mode] - Display main form";
                }
                XmlHelper.SetInnerText(doc, xpath, text);


                // HKLM is opened read-only. If the key is missing, the System nodes keep whatever
                // text the template holds.
                RegistryKey key = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion");
                if (key != null)
                {
                    xpath = "/StartupLog/System/ProductName";
                    // GetRegistryKeyValue gives "" for a missing value, so an absent entry leaves
                    // an empty node rather than throwing.
                    XmlHelper.SetInnerText(doc, xpath, GetRegistryKeyValue(key, "ProductName"));

                    xpath = "/StartupLog/System/CSDVersion";
                    XmlHelper.SetInnerText(doc, xpath, GetRegistryKeyValue(key, "CSDVersion"));

                    xpath = "/StartupLog/System/SystemRoot";
                    XmlHelper.SetInnerText(doc, xpath, GetRegistryKeyValue(key, "SystemRoot"));

                    xpath = "/StartupLog/System/CurrentVersion";
                    XmlHelper.SetInnerText(doc, xpath, GetRegistryKeyValue(key, "CurrentVersion"));

                    xpath = "/StartupLog/System/CurrentBuildNumber";
                    XmlHelper.SetInnerText(doc, xpath, GetRegistryKeyValue(key, "CurrentBuildNumber"));

                    xpath = "/StartupLog/System/CurrentType";
                    XmlHelper.SetInnerText(doc, xpath, GetRegistryKeyValue(key, "CurrentType"));
                }

                xpath = "/StartupLog/Application";
                XmlHelper.SetAttributeValue(doc, xpath, "version", VersionInformation.GetFullVersion());

                xpath = "/StartupLog/Application";
                XmlHelper.SetAttributeValue(doc, xpath, "msversion", this.MicroStationVersion);

                xpath = "/StartupLog/Application/MdlPath";
                XmlHelper.SetInnerText(doc, xpath, this.MdlFullPath);

                xpath = "/StartupLog/Application/DllPath";
                XmlHelper.SetInnerText(doc, xpath, this.DllFullPath);

                xpath = "/StartupLog/Application/ExePath";
                // The executable path is built from AssemblyFolderPath and is not checked for
                // existence.
                XmlHelper.SetInnerText(doc, xpath, this.AssemblyFolderPath + "\\SheetInfo.exe");

                xpath = "/StartupLog/Application/XmlPath";
                XmlHelper.SetInnerText(doc, xpath, Settings.DocPath);

                xpath = "/StartupLog/Application/StartupCommand";
                XmlHelper.SetInnerText(doc, xpath, this.StartupCommand);

                xpath = "/StartupLog/CurrentDesignFile/DgnPath";
                string dgn_path = this.SendMessage("GetCurrentDesignFilePath");
                XmlHelper.SetInnerText(doc, xpath, dgn_path);

                xpath = "/StartupLog/CurrentDesignFile/ProjectPath";
                XmlHelper.SetInnerText(doc, xpath, this.ProjectFolderPath);

                xpath = "/StartupLog/CurrentDesignFile/ComponentFolderName";
                XmlHelper.SetInnerText(doc, xpath, this.ComponentFolderName);

                xpath = "/StartupLog/Configuration/ROOTDIR";
                // Each configuration variable is expanded by the host. A missing variable, or no
                // Messaging, yields "".
                string value = this.SendMessage("ExpandConfigValue:_ROOTDIR");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/USTN_SYSTEM";
                value = this.SendMessage("ExpandConfigValue:_USTN_SYSTEM");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/USTN_SITE";
                value = this.SendMessage("ExpandConfigValue:_USTN_SITE");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/USTN_PROJECTCFG";
                value = this.SendMessage("ExpandConfigValue:_USTN_PROJECTCFG");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/USTN_USERCFG";
                value = this.SendMessage("ExpandConfigValue:_USTN_USERCFG");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/USTN_FIRSTDGNAPPS";
                value = this.SendMessage("ExpandConfigValue:_USTN_FIRSTDGNAPPS");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/USTN_FIRSTDGNFILE";
                value = this.SendMessage("ExpandConfigValue:_USTN_FIRSTDGNFILE");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/MS_DGNAPPS";
                value = this.SendMessage("ExpandConfigValue:MS_DGNAPPS");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/MS_INITAPPS";
                value = this.SendMessage("ExpandConfigValue:MS_INITAPPS");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Configuration/MS_VBAAUTOLOADPROJECTS";
                value = this.SendMessage("ExpandConfigValue:MS_VBAAUTOLOADPROJECTS");
                XmlHelper.SetInnerText(doc, xpath, value);

                xpath = "/StartupLog/Settings/AppSettingsPath";
                XmlHelper.SetInnerText(doc, xpath, Settings.DocPath);
                // The exists attribute is the Boolean text "True" or "False" from File.Exists.
                XmlHelper.SetAttributeValue(doc, xpath, "exists", File.Exists(Settings.DocPath).ToString());

                xpath = "/StartupLog/Settings/SiteSettingsPath";
                XmlHelper.SetInnerText(doc, xpath, Settings.SiteSettingsPath);
                XmlHelper.SetAttributeValue(doc, xpath, "exists", File.Exists(Settings.SiteSettingsPath).ToString());

                xpath = "/StartupLog/Settings/ProjectSettingsPath";
                XmlHelper.SetInnerText(doc, xpath, Settings.ProjectSettingsPath);
                XmlHelper.SetAttributeValue(doc, xpath, "exists", File.Exists(Settings.ProjectSettingsPath).ToString());
                
                // If the template lacks this node, or SettingsMetaData lacks its root, the
                // exception ends this block before Save.
                XmlNode old_node = doc.SelectSingleNode("/StartupLog/Settings/SheetInfoSettingsMetaData");
                old_node.InnerXml = this.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData").InnerXml;

                doc.Save(fullpath);
            }
            catch (Exception ex)
            {
                // Any failure in building the startup log shows only the raw message, and the
                // application log below is still created.
                MessageBox.Show(ex.Message);
            }

            // load the ApplicationLog.xml template into doc

            try
            {
                // Builds a fresh application log from its template, resets LoggingNode to the
                // root, and overwrites LoggingDocFullPath. Failures are swallowed.
                string template = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.Logging.ApplicationLog.xml");

                this.LoggingDoc = new XmlDocument();
                this.LoggingDoc.LoadXml(template);
                this.LoggingNode = this.LoggingDoc.SelectSingleNode("/ApplicationLog");

                this.LoggingDoc.Save(LoggingDocFullPath);
            }
            catch
            {
            
            }
        }

        /// <summary>
        /// Returns the value's ToString text, trimmed, so numeric values come back as decimal text.
        /// A missing value or a read error gives "".
        /// </summary>
        internal string GetRegistryKeyValue(RegistryKey regkey, string name)
        {
            string value = "";
            try
            {
                object registryValue = regkey.GetValue(name);
                if (registryValue != null)
                {
                    value = registryValue.ToString().Trim();
                }
            }
            catch
            {
            }
            return value;
        }

        /// <summary>
        /// An empty or non-integer PELTELIN_SHEETINFO_DEBUG leaves DebugMode unchanged, which is 0
        /// on a fresh start. Values above 2 make Debug show nothing but still change LoadMainForm's
        /// first placement and Startup's dump check.
        /// </summary>
        internal void InitializeDebugging()
        {
            string value = this.SendMessage("ExpandConfigValue:PELTELIN_SHEETINFO_DEBUG");

            try
            {
                if (value.Length > 0)
                {
                    this.DebugMode = int.Parse(value);
                }
            }
            catch
            {
            }

            // In mode 2, any Debug2.txt already in the temp folder is removed so that the file
            // holds only this run's messages. Delete failures are ignored.
            if (this.DebugMode == 2)
            {
                string fullpath = this.TempFolderPath + "Debug2.txt";

                // delete old debug file
                try
                {
                    if (File.Exists(fullpath))
                    {
                        File.Delete(fullpath);
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Mode 2 opens Debug2.txt in append mode for each call and closes it again. A message
        /// "A\nB" is written as a dashed line, A, B, and another dashed line. Any write failure is
        /// swallowed.
        /// </summary>
        internal void Debug(string message)
        {
            if (this.DebugMode <= 0)
            {
                return;
            }

            if (this.DebugMode == 1)
            {
                ShowMessageBox(message);
                return;
            }

            if (this.DebugMode == 2)
            {
                StreamWriter writer = null;

                try
                {
                    writer = new StreamWriter(this.TempFolderPath + "Debug2.txt", true);
                    writer.WriteLine("-------------------------------------------------------------");
                    string[] parts = message.Split('\n');
                    foreach (string part in parts)
                    {
                        writer.WriteLine(part);
                    }
                    writer.WriteLine("-------------------------------------------------------------");
                }
                catch
                {

                }

                try
                {
                    if (writer != null)
                    {
                        writer.Flush();
                        writer.Close();
                    }
                }
                catch
                {

                }
            }
        }

        /// <summary>
        /// Nests the new node under the current LoggingNode rather than at the root.
        /// </summary>
        internal XmlNode AppendLogEntryNode(string procedure)
        {
            return AppendLogEntryNode(procedure, false);
        }

        /// <summary>
        /// A true root_node, or a null LoggingNode, restarts at /ApplicationLog. The new node
        /// becomes the current LoggingNode and the document is saved. Returns null after a warning
        /// box when no document is loaded, or after an exception box when creation or saving fails.
        /// </summary>
        internal XmlNode AppendLogEntryNode(string procedure, bool root_node)
        {
            XmlNode procedure_node = null;

            if (LoggingDoc == null)
            {
                ShowWarningBox("Logging document not loaded.");
                return null;
            }

            try
            {
                if ((root_node == true) || (LoggingNode == null))
                {
                    this.LoggingNode = this.LoggingDoc.SelectSingleNode("/ApplicationLog");
                }
                procedure_node = XmlHelper.CreateChildNode(LoggingNode, procedure);
                this.LoggingNode = procedure_node;

                this.LoggingDoc.Save(this.LoggingDocFullPath);
            }
            catch (Exception ex)
            {
                this.ShowExceptionBox(ex);
            }

            return procedure_node;
        }

        internal void AppendLogEntry(XmlNode log_node, string description)
        {
            AppendLogEntry(log_node, description, "", "", "");
        }

        internal void AppendLogEntry(XmlNode log_node, string description, string info)
        {
            AppendLogEntry(log_node, description, info, "", "");
        }

        internal void AppendLogEntry(XmlNode log_node, string description, string info1, string info2)
        {
            AppendLogEntry(log_node, description, info1, info2, "");
        }

        /// <summary>
        /// A non-null log_node first becomes the current LoggingNode; a null one appends under
        /// whatever node is current. An Info child is added only for each non-empty info string:
        /// for example, info "a", "", "c" gives two Info children. Any failure, including a null
        /// info string, is swallowed and skips the save.
        /// </summary>
        internal void AppendLogEntry(XmlNode log_node, string description, string info1, string info2, string info3)
        {
            XmlNode log_entry = null;
            XmlNode node = null;

            if (log_node != null)
            {
                this.LoggingNode = log_node;
            }

            try
            {
                log_entry = XmlHelper.CreateChildNode(LoggingNode, "LogEntry");
                XmlHelper.AppendAttribute(log_entry, "desc", description);

                if (info1.Length > 0)
                {
                    node = XmlHelper.CreateChildNode(log_entry, "Info");
                    XmlHelper.SetInnerText(node, ".", info1);
                }

                if (info2.Length > 0)
                {
                    node = XmlHelper.CreateChildNode(log_entry, "Info");
                    XmlHelper.SetInnerText(node, ".", info2);
                }

                if (info3.Length > 0)
                {
                    node = XmlHelper.CreateChildNode(log_entry, "Info");
                    XmlHelper.SetInnerText(node, ".", info3);
                }

                this.LoggingDoc.Save(this.LoggingDocFullPath);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Opens SheetInfoLog.txt in TempFolderPath with overwrite. On failure the writer stays as
        /// it was.
        /// </summary>
        internal void OpenLogFile()
        {
            try
            {
                string folderpath = this.TempFolderPath;
                LogFileWriter = new StreamWriter(folderpath + "SheetInfoLog.txt", false);
            }
            catch
            {

            }
        }

        /// <summary>
        /// Each entry is written with a CRLF ending. Errors are swallowed.
        /// </summary>
        internal void WriteToLog(string log_entry)
        {
            if (LogFileWriter == null)
            {
                return;
            }

            try
            {
                LogFileWriter.Write(log_entry + "\r\n");
            }
            catch
            {
            }
        }

        /// <summary>
        /// After Close, the writer field keeps its reference, so a later WriteToLog throws inside
        /// its try and writes nothing.
        /// </summary>
        internal void CloseLogFile()
        {
            if (LogFileWriter == null)
            {
                return;
            }

            try
            {
                LogFileWriter.Flush();
                LogFileWriter.Close();
            }
            catch
            {
            }
        }

        /// <summary>
        /// The parameterless form always allows error dialogs.
        /// </summary>
        internal void InitializeTempFolder()
        {
            InitializeTempFolder(true);
        }

        /// <summary>
        /// Uses the folder named by PELTELIN_SHEETINFO_TEMP, with forward slashes converted to
        /// backslashes. A blank value falls back to the dated per-user folder with messages off.
        /// Any failure in this path is rethrown as a generic exception naming the folder.
        /// </summary>
        internal void InitializeTempFolderForSingleDesignFileIndex()
        {
            try
            {
                TempFolderPath = this.SendMessage("ExpandConfigValue:PELTELIN_SHEETINFO_TEMP");
                TempFolderPath = TempFolderPath.Trim();
                TempFolderPath = TempFolderPath.Replace("/", "\\");

                if (TempFolderPath == "")
                {
                    InitializeTempFolder(false);
                    return;
                }

                if (!TempFolderPath.EndsWith("\\"))
                {
                    TempFolderPath += "\\";
                }

                this.LogFolderPath = this.TempFolderPath + "Logs\\";

                if (RunningInHiddenMode)
                {
                    this.LoggingDocFullPath = this.LogFolderPath + "ApplicationLog_Process.xml";
                }
                else
                {
                    this.LoggingDocFullPath = this.LogFolderPath + "ApplicationLog.xml";
                }

                // The existing log document is read into memory before the folder below is wiped,
                // so its earlier entries are kept in LoggingDoc.
                if (File.Exists(LoggingDocFullPath))
                {
                    this.LoggingDoc = new XmlDocument();
                    this.LoggingDoc.Load(LoggingDocFullPath);
                }
                else
                {
                    this.LoggingDoc = null;
                }

                if (Directory.Exists(TempFolderPath))
                {
                    // Deletion is retried up to 100 times with no pause, stopping as soon as the
                    // folder is gone. The final attempt after the loop sits outside the inner
                    // catch, so a persistent failure reaches the outer catch and is rethrown.
                    for (int i = 0; i < 100; i++)
                    {
                        try
                        {
                            if (Directory.Exists(TempFolderPath))
                            {
                                Directory.Delete(TempFolderPath, true);
                            }
                            else
                            {
                                break;
                            }
                        }
                        catch
                        {
                        }
                    }

                    if (Directory.Exists(TempFolderPath))
                    {
                        Directory.Delete(TempFolderPath, true);
                    }
                }

                // The folder is recreated empty, without its Logs subfolder.
                Directory.CreateDirectory(TempFolderPath);
            }
            catch
            {
                throw (new Exception("Unable to initialize temp folder: " + TempFolderPath));
            }
        }

        /// <summary>
        /// The steps run in order: find or create the per-user temp root, delete subfolders from
        /// earlier days, create a fresh folder named by the date plus the time, tell the host its
        /// path, and derive the log paths. Folder names follow the pattern yyyy.MM.dd.HHmmss.fff.
        /// </summary>
        internal void InitializeTempFolder(bool show_messages)
        {
            this.HostTempFolderPath = this.SendMessage("ExpandConfigValue:PELTELIN_SHEETINFO_TEMP_DIR");
            this.CMBatchTempFolderPath = this.SendMessage("ExpandConfigValue:CMBATCH_TEMP_DIR");

            // make user temp root if doesn't exist
            string temp_root = this.GetTempFolderPath();

            // 'yyyy.mm.dd' prefix for today
            string yyyymmdd = DateTime.Now.ToString("yyyy.MM.dd");
            
            // delete all temp folders not created today
            this.DeleteTempSubFolders(temp_root, yyyymmdd, show_messages);

            // create unique temp folder path
            this.CreateTempFolderPath(temp_root, yyyymmdd, show_messages);
            // The host is told the path only after the folder was created; a creation failure
            // throws before this line.
            this.SendMessage("SetTempFolderPath:" + this.TempFolderPath);

            // log files
            try
            {
                this.LogFolderPath = this.TempFolderPath + "Logs\\";

                if (RunningInHiddenMode)
                {
                    this.LoggingDocFullPath = this.LogFolderPath + "ApplicationLog_Process.xml";
                }
                else
                {
                    this.LoggingDocFullPath = this.LogFolderPath + "ApplicationLog.xml";
                }


                // The folder was just created, so unless a leftover folder had the same name the
                // file is absent and LoggingDoc becomes null until CreateStartupLog builds one.
                if (File.Exists(LoggingDocFullPath))
                {
                    this.LoggingDoc = new XmlDocument();
                    this.LoggingDoc.Load(LoggingDocFullPath);
                }
                else
                {
                    this.LoggingDoc = null;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Reads the workspace variable directly through COM rather than through the host message
        /// channel. Any exception gives "".
        /// </summary>
        internal string ConfigurationVariableValue(string name, bool expand)
        {
            string value = "";

            try
            {
                value = AddInMain.ComApp.ActiveWorkspace.ConfigurationVariableValue(name, expand);
            }
            catch
            {
            }

            return value;
        }

        /// <summary>
        /// Builds LocalApplicationData\[_USTN_USERNAME\]SheetInfo\Temp\ and creates it if missing;
        /// for example, a user name abc gives &lt;LocalApplicationData&gt;\abc\SheetInfo\Temp\.
        /// Directory creation errors propagate to the caller.
        /// </summary>
        internal string GetTempFolderPath()
        {
            string root_path = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).Trim() + "\\";
            string user_name = this.ConfigurationVariableValue("_USTN_USERNAME", true).Trim();
            string temp_root = root_path;
            if (user_name != "")
            {
                temp_root += (user_name + "\\");
            }
            temp_root += "SheetInfo\\Temp\\";   // generate temp root path
            if (!Directory.Exists(temp_root))
            {
                Directory.CreateDirectory(temp_root);
            }

            return temp_root;
        }

        /// <summary>
        /// On failure, TempFolderPath already holds the candidate name, which the message and the
        /// thrown exception report.
        /// </summary>
        private void CreateTempFolderPath(string temp_root, string yyyymmdd, bool show_messages)
        {
            try
            {
                this.TempFolderPath = GetUniqueFolderPath(temp_root, yyyymmdd);
                Directory.CreateDirectory(this.TempFolderPath);
            }
            catch
            {
                if (show_messages)
                {
                    string message = "SheetInfo was unable to create the temp folder.  You may have a Windows permissions issue.    ";
                    message += "\n";
                    message += "Temp Folder:\n";
                    message += (TempFolderPath + "     \n\n");
                    MessageBox.Show(message, "SheetInfo - Unable to initialize temp folder");
                }
                throw (new Exception("Unable to initialize temp folder: \n" + TempFolderPath));
            }
        }

        /// <summary>
        /// Deletes every subfolder whose name does not start with today's yyyy.MM.dd prefix, so
        /// today's folders survive. Folders that cannot be deleted are skipped. Files directly in
        /// the root are left alone.
        /// </summary>
        private void DeleteTempSubFolders(string temp_root, string yyyymmdd, bool show_messages)
        {
            DirectoryInfo temp_folder = new DirectoryInfo(temp_root);

            if ( temp_folder.Exists )
            {
                DirectoryInfo[] files = temp_folder.GetDirectories();

                foreach (DirectoryInfo file in files)
                {
                    try
                    {
                        if ( !file.Name.StartsWith(yyyymmdd) )
                        {
                            Directory.Delete(file.FullName, true);
                        }
                    }
                    catch
                    {
                        continue;
                    }
                }

                return;
            }

            // Reached only when the root does not exist. GetTempFolderPath normally creates it
            // first, so this branch runs only if the root vanished in between.
            try
            {
                temp_folder.Create();
            }
            catch ( Exception ex )
            {
                if (show_messages)
                {
                    string message = "";
                    message += "SheetInfo was unable to create the temp folder.  ";
                    message += "You may have a Windows permissions issue.  ";
                    message += "Temp Folder:\n";
                    message += (temp_root + "     \n\n");
                    message += "Exception: " + ex.Message;
                    MessageBox.Show(message, "SheetInfo - Unable to initialize temp folder");
                }

                throw (new Exception("Unable to initialize temp folder: \n" + this.TempFolderPath));
            }
        }
        
        /// <summary>
        /// Forms parent + prefix + ".HHmmss.fff" + separator, for example prefix yyyy.MM.dd
        /// followed by ".142305.127\". The clock is re-read on each pass, up to 1001 checks with no
        /// pause. If every candidate exists, the last one is returned even though it exists.
        /// </summary>
        private string GetUniqueFolderPath(string parent_folder_path, string root_file_name)
        {
            int attempts = 0;
            string folder_path = "";

            do
            {
                folder_path = parent_folder_path + root_file_name;
                folder_path += DateTime.Now.ToString(".HHmmss.fff") + System.IO.Path.DirectorySeparatorChar;
                if (!Directory.Exists(folder_path))
                {
                    return folder_path;
                }

                attempts++;

            } while (attempts <= 1000);

            return folder_path;
        }

        /// <summary>
        /// Tries three cases in order. A MS_DESIGNSEED containing a backslash is used as a full
        /// path. A MS_SEEDFILES with no semicolon is joined with the seed name. Otherwise each
        /// semicolon-separated folder is searched. Returns true and sets SeedDgnFilePath only when
        /// the file exists.
        /// </summary>
        internal bool SetSeedDgnFilePath(XmlNode log_node)
        {
            this.SeedDgnFilePath = "";

            // get seed file paths
            string seed_file_name = SendMessage("ExpandConfigValue:MS_DESIGNSEED");
            string seed_folder_path = SendMessage("ExpandConfigValue:MS_SEEDFILES");
            seed_file_name = seed_file_name.Replace("/", "\\");
            seed_folder_path = seed_folder_path.Replace("/", "\\");

            if (log_node != null)
            {
                this.AppendLogEntry(log_node, "Get seed file configuration variables.", "MS_DESIGNSEED=" + seed_file_name, "MS_SEEDFILES=" + seed_folder_path);
            }

            // if specified seed file path, then don't search MS_SEEDFILES
            string seedpath = "";
            bool found_seed_file = false;

            // The backslash test runs after the slash conversion, so "seeds/x.dgn" counts as a
            // full path and MS_SEEDFILES is never consulted.
            if (seed_file_name.IndexOf("\\") >= 0)
            {
                seedpath = seed_file_name;
                found_seed_file = File.Exists(seedpath);

                if (log_node != null)
                {
                    this.AppendLogEntry(log_node, ("Seed file path specified in MS_DESIGNSEED."), ("File path=" + seedpath), ("File found=" + found_seed_file.ToString()));
                }

                if (found_seed_file)
                {
                    this.SeedDgnFilePath = seedpath;
                    return true;
                }
                
                if (log_node != null)
                {
                    this.AppendLogEntry(log_node, "Specified seed file doesn't exist.");
                }
                
                return false;
            }

            // check for single seed folder (not mult. separated by semi-colons)
            if (seed_folder_path.IndexOf(";") < 0)
            {
                // An empty MS_SEEDFILES gives "\" + name here. Any single folder gets a trailing
                // backslash before the name.
                seedpath = seed_folder_path;
                if (!seedpath.EndsWith("\\")) seedpath += "\\";
                seedpath += seed_file_name;
                if (File.Exists(seedpath))
                {
                    found_seed_file = true;
                }

                if (log_node != null)
                {
                    this.AppendLogEntry(log_node, ("Seed file path specified as MS_SEEDFILES+MS_DESIGNSEED."), ("File path=" + seedpath), ("File found=" + found_seed_file.ToString()));
                }

                if (found_seed_file)
                {
                    this.SeedDgnFilePath = seedpath;
                    return true;
                }
                
                if (log_node != null)
                {
                    this.AppendLogEntry(log_node, "Specified seed file doesn't exist.");
                }
                
                return false;
            }

            // if here, then split folders and search
            string[] folders = seed_folder_path.Split(';');
            // Folders are checked left to right and the first match wins; for example, "a;b"
            // checks a\name and then b\name.
            found_seed_file = false;
            foreach (string folder in folders)
            {
                seedpath = folder;
                if (!seedpath.EndsWith("\\")) seedpath += "\\";
                seedpath += seed_file_name;
                if (File.Exists(seedpath))
                {
                    found_seed_file = true;
                    break;
                }
            }
            
            // When nothing matches, seedpath still holds the last candidate, but SeedDgnFilePath
            // stays "".
            if (found_seed_file)
            {
                if (log_node != null)
                {
                    this.AppendLogEntry(log_node, "Seed file path specified by searching MS_SEEDFILES for MS_DESIGNSEED.", "File found=" + seedpath);
                }

                this.SeedDgnFilePath = seedpath;
                return true;
            }

            if (log_node != null)
            {
                this.AppendLogEntry(log_node, "Seed file path specified by searching MS_SEEDFILES for MS_DESIGNSEED.", "File not found");
            }
            
            return false;
        }

        /// <summary>
        /// Copies the configured seed over TempFolderPath + "SheetInfo.temp.dgn". Returns false,
        /// with a log entry, when no seed is found or the copy fails. Without a given node, a new
        /// procedure node is opened under the current log node.
        /// </summary>
        internal bool CreateTemporaryDesignFile(XmlNode log_node)
        {
            TempDgnFilePath = TempFolderPath + "SheetInfo.temp.dgn";

            if (log_node == null)
            {
                log_node = this.AppendLogEntryNode("App.CreateTemporaryDesignFile");
            }

            this.AppendLogEntry(log_node, "Creating temp design file...", this.TempDgnFilePath);

            // get seed file path
            if (!SetSeedDgnFilePath(log_node))
            {
                // SeedDgnFilePath is "" at this point, because SetSeedDgnFilePath cleared it and
                // found nothing.
                this.AppendLogEntry(log_node, "Unable to find seed file.", this.SeedDgnFilePath);
                return false;
            }
            
            // copy seed to temp.dgn
            try
            {
                // The last argument allows overwriting, so a temp file left by an earlier call is
                // replaced.
                File.Copy(this.SeedDgnFilePath, this.TempDgnFilePath, true);
            }
            catch ( Exception ex )
            {
                this.AppendLogEntry(log_node, "Unable to copy seed file.", ex.Message);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Only paths starting with "." are resolved against the root; any other path is returned
        /// trimmed with backslashes. For example, root "C:/proj/" and ".\sheets\a.dgn" give
        /// "C:\proj\sheets\a.dgn". A lone "." throws at the index check and comes back as "".
        /// </summary>
        internal string GetAbsolutePath(string project_root, string relative_path)
        {
            project_root = project_root.Trim();
            project_root = project_root.Replace("/", "\\");
            project_root = project_root.TrimEnd('\\');

            relative_path = relative_path.Trim();
            relative_path = relative_path.Replace("/", "\\");
            string absolute_path = relative_path;

            try
            {
                if (relative_path.StartsWith("."))
                {
                    // Every leading dot is stripped, so both ".\x" and "..\x" resolve to root +
                    // "\x".
                    relative_path = relative_path.TrimStart('.');
                    if (relative_path[0] != '\\')
                    {
                        relative_path = "\\" + relative_path;
                    }
                    absolute_path = project_root + relative_path;
                }
            }
            catch
            {
                absolute_path = relative_path;
            }

            return absolute_path;
        }

        /// <summary>
        /// Both inputs are lowercased and converted to forward slashes, so the result uses that
        /// form whether or not the root matched. GetAbsolutePath accepts it back, because it
        /// converts slashes again. A blank root returns the input untouched.
        /// </summary>
        internal string GetRelativePath(string project_root, string absolute_path)
        {
            project_root = project_root.Trim();
            if (project_root == "")
            {
                return absolute_path;
            }

            string relative_path = "";

            project_root = project_root.Replace("\\", "/");
            absolute_path = absolute_path.Replace("\\", "/");

            project_root = project_root.ToLower();
            absolute_path = absolute_path.ToLower();

            if (!project_root.EndsWith("/"))
            {
                project_root = project_root + "/";
            }

            // The cut is counted from the start of the string and keeps the root's final slash.
            // For example, root "C:\Proj" and "C:\Proj\Sheets\A.dgn" give "c:/proj/" and
            // "c:/proj/sheets/a.dgn"; Substring(7) is "/sheets/a.dgn", giving "./sheets/a.dgn".
            if (absolute_path.IndexOf(project_root) >= 0)
            {
                relative_path = absolute_path.Substring(project_root.Length - 1);
                relative_path = "." + relative_path;
            }
            else
            {
                relative_path = absolute_path;
            }

            return relative_path;
        }

        /// <summary>
        /// Returns the UTC last-write time as a Windows file-time count in decimal digits. Returns
        /// "" when the file is missing or the lookup fails.
        /// </summary>
        internal string GetFileStamp(string filepath)
        {
            string empty_stamp = "";

            string file_stamp = empty_stamp;

            try
            {
                if (File.Exists(filepath))
                {
                    file_stamp = File.GetLastWriteTimeUtc(filepath).ToFileTimeUtc().ToString();
                }
            }
            catch
            {
                file_stamp = empty_stamp;
            }

            return file_stamp;
        }

        /// <summary>
        /// Resolves a "."-relative path against the root before stamping it.
        /// </summary>
        internal string GetFileStamp(string project_root, string relative_path)
        {
            string filepath = GetAbsolutePath(project_root, relative_path);
            string file_stamp = GetFileStamp(filepath);

            return file_stamp;
        }

        /// <summary>
        /// Appends a backslash to MSDIR if it has no trailing separator, then checks ustation.exe
        /// first and the second executable name next. When neither file exists, the exception names
        /// only the ustation.exe path.
        /// </summary>
        internal string GetMicroStationExePath()
        {
            string msdir = this.SendMessage("ExpandConfigValue:MSDIR");
            if (!msdir.EndsWith("/") && !msdir.EndsWith("\\"))
            {
                msdir += "\\";
            }

            string filepath = msdir + "ustation.exe";
            if (File.Exists(filepath))
            {
                return filepath;
            }

            string geopak_filepath = msdir + "PowerGEOPAK.exe";
            if (File.Exists(geopak_filepath))
            {
                return geopak_filepath;
            }
            
            throw (new Exception("MicroStation not found from MSDIR.\n\nFile not found: " + filepath));
        }

        /// <summary>
        /// Hands the text to Messaging.RunMessage and returns its result; Startup uses it for the
        /// startup command. Returns "" before Messaging exists.
        /// </summary>
        internal string RunMessage(string message)
        {
            if (Messaging == null)
            {
                return "";
            }

            return Messaging.RunMessage(message);
        }

        /// <summary>
        /// Returns the reply from Messaging.Messenger, which the callers here treat as the host's
        /// answer. Returns "" before Messaging exists.
        /// </summary>
        internal string SendMessage(string message)
        {
            if (Messaging == null)
            {
                return "";
            }

            return Messaging.Messenger.SendMessage(message);
        }

        /// <summary>
        /// Returns no reply to the caller. Does nothing before Messaging exists.
        /// </summary>
        internal void PostMessage(string message)
        {
            if (Messaging == null)
            {
                return;
            }

            Messaging.Messenger.PostMessage(message);
        }

        internal void ShowMainForm()
        {
            // take main form out of offscreen area and show it.
            if (MainForm != null)
            {
                // An existing form is only moved back to SavedMainFormLocation; Show is not called
                // again.
                MainForm.Location = SavedMainFormLocation;
                return;
            }

            LoadMainForm();
        }

        internal void MainFormActivated()
        {
            // While the main form is visible, activating it passes focus on to a visible child
            // form.
            if ((MainForm != null) && MainForm.Visible)
            {
                if ((ChildForm != null) && ChildForm.Visible)
                {
                    ChildForm.Focus();
                }
            }
        }

        internal void ChildFormActivated()
        {
            // While the child form is visible, activating it passes focus on to an open message
            // box.
            if ((ChildForm != null) && ChildForm.Visible)
            {
                if ((MessageBoxEx != null) && MessageBoxEx.Visible)
                {
                    MessageBoxEx.Focus();
                }
            }
        }

        /// <summary>
        /// Requires MainForm to be non-null, because its location is read first.
        /// </summary>
        internal void HideMainForm()
        {
            // take main form out of UI area and hide it.
            Point p = MainForm.Location;
            // An already-hidden form returns early, so SavedMainFormLocation keeps the last
            // on-screen position instead of -1000,-1000.
            if ((p.X == -1000) && (p.Y == -1000))
            {
                return;
            }

            SavedMainFormLocation = MainForm.Location;
            MainForm.Location = new Point(-1000, -1000);
            // The host is asked to show itself after the navigator has been moved away.
            SendMessage("ShowMicroStation");
        }

        internal void ShowWarningBox(string message)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// The default button is the first one. The caller receives the pressed button's name as
        /// text.
        /// </summary>
        internal string ShowQuestionBox(string message, string caption, MessageBoxButtons buttons)
        {
            return ShowMessageBox(message, caption, buttons, MessageBoxIcon.Question, 1);
        }

        /// <summary>
        /// If the styled box fails, the same text goes to a plain message box.
        /// </summary>
        internal void ShowExceptionBox(Exception ex)
        {
            try
            {
                this.ShowWarningBox(ex.Message + "\n\n" + ex.StackTrace);
            }
            catch
            {
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
            }
        }

        internal void ShowMessageBox(string message)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        internal void ShowMessageBox(string message, MessageBoxIcon icon)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, icon);
        }

        internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return ShowMessageBox(message, "SheetInfo", buttons, icon, 1);
        }

        internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
        {
            return ShowMessageBox(message, "SheetInfo", buttons, icon, default_button);
        }

        internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return ShowMessageBox(message, caption, buttons, icon, 1);
        }

        /// <summary>
        /// The icon is matched to MessageBoxExIcon by name, and unknown names become Information.
        /// Any failure, including a null MainForm, falls back to a plain MessageBox, whose
        /// DialogResult name such as "OK" is returned instead.
        /// </summary>
        internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
        {
            string response = "";

            try
            {
                MessageBoxEx = null;

                MessageBoxEx = MessageBoxExManager.CreateMessageBox(null);
                MessageBoxEx.Caption = caption;
                MessageBoxEx.Text = message;
                MessageBoxEx.AddButtons(buttons);
                MessageBoxEx.SetDefaultButton(default_button);

                try
                {
                    object icon_object = Enum.Parse(typeof(MessageBoxExIcon), icon.ToString());
                    MessageBoxEx.Icon = (MessageBoxExIcon)icon_object;
                }
                catch
                {
                    MessageBoxEx.Icon = MessageBoxExIcon.Information;
                }

                MessageBoxEx.SetApplicationObject(this);

                MessageBoxEx.DoLayout();

                // The box is centred horizontally on the main form and placed 55 pixels below its
                // top; for example, form X 300 and width 600 with a box width of 200 give x = 500.
                int x = MainForm.Location.X + (MainForm.Width / 2) - (MessageBoxEx.Width / 2);
                int y = MainForm.Location.Y + 55;

                // A negative position, such as when the main form is parked at -1000,-1000,
                // re-centres the box on the primary screen.
                if ((x < 0) || (y < 0))
                {
                    x = (Screen.PrimaryScreen.Bounds.Width / 2) - (MessageBoxEx.Width / 2);
                    y = (Screen.PrimaryScreen.Bounds.Height / 2) - (MessageBoxEx.Height / 2);
                }

                MessageBoxEx.Location = new Point(x, y);

                response = MessageBoxEx.Show(MainForm);
            }
            catch
            {
                DialogResult result = MessageBox.Show(message, caption, buttons, icon);
                response = result.ToString();
            }

            // Cleared after the box closes, so ChildFormActivated does not try to focus a closed
            // box.
            MessageBoxEx = null;

            return response;
        }

        /// <summary>
        /// form_object must be a Form and MainForm must exist, since both are dereferenced below.
        /// The child is centred horizontally on the main form and placed 18 pixels below its top.
        /// </summary>
        internal void ShowChildForm(object form_object)
        {
            ChildForm = form_object as Form;

            SendMessage("SetAppWindowOwned:" + ChildForm.Handle.ToString());

            // ---------------------------------------------------------------
            // used to avoid 'Parameter is not valid.' error in grid
            MainForm.NavigatorView.dataGrid1.Enabled = false;
            // ---------------------------------------------------------------

            int x = MainForm.Location.X + (MainForm.Width / 2) - (ChildForm.Width / 2);
            int y = MainForm.Location.Y + 18;

            ChildForm.Location = new Point(x, y);
            
            ChildForm.Show();
        }

        /// <summary>
        /// ChildForm is cleared before the MainForm check, so the closed child is forgotten even
        /// when no main form is left.
        /// </summary>
        internal void ChildFormClosed()
        {
            ChildForm = null;
            
            if (MainForm == null) return;
                        
            // ---------------------------------------------------------------
            // used to avoid 'Parameter is not valid.' error in grid
            MainForm.NavigatorView.dataGrid1.Enabled = true;
            // ---------------------------------------------------------------

            // ---------------------------------------------------------------
            // resize main form and back again to repaint the form and grid
            // ---------------------------------------------------------------
            int w = MainForm.Size.Width;
            // The grid is re-enabled before the one-pixel resize and the resize back, so the
            // repaint draws it in its enabled state.
            int h = MainForm.Size.Height;
            MainForm.Size = new System.Drawing.Size(w + 1, h + 1);  // resize main form to repaint main form and grid
            MainForm.Size = new System.Drawing.Size(w, h);   // resize back to original
            // ---------------------------------------------------------------
        }


        #region Initialization

        /// <summary>
        /// The body is empty. Declaring a static constructor makes the runtime run the static field
        /// initialisers, such as Instance = null, only on the first use of the type.
        /// </summary>
        static Application()
        {
        }

        #endregion // Initialization
    }
}
