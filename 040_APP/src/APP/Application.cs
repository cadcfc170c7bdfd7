/*
 * Central application object that runs startup, talks to a CAD host through message strings, and
 * builds or rebuilds the interface windows shown with that host. Startup replies to the launching
 * DLL first so that Messages exists. StartApplication then checks the license, creates settings,
 * images and the editor, and branches. In DLL mode it builds the interface objects, logs host
 * details and calls LoadCADInterface; otherwise it shows the app starter or the editor. Host
 * queries go through SendMessage or PostMessage, which do nothing while Messages is null. Helpers
 * resolve relative paths against AssemblyFolderPath, pick the platform's half of dual command
 * strings, expand configuration expressions, and convert form positions to and from offsets
 * against the host's application window.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using System.Collections;
using System.Security.Permissions;

using System.Xml.XPath;
using BRIVABEX.Helpers;
using System.Runtime.InteropServices;

using APP.Versioning;
using APP.Bradelio.Toolbars;
using APP.Bradelio.TreeViews;
using APP.Bradelio.Browser;
using APP.Bradelio.TabList;
using APP.Bradelio.Keyin;
using APP.Bradelio.Buttons;
using APP.Bradelio.AppStarter;



namespace APP {
    /// <summary>
    /// Holds the shared state read by the interface classes it constructs, each of which is handed
    /// this instance; most fields are filled during startup and the interface objects are replaced
    /// on every reload.
    /// </summary>
    class Application {

        // Imported Functions

        #region Win32 Functions
        [DllImport("shell32.dll", EntryPoint = "ShellExecute")]
        static extern IntPtr ShellExecute(IntPtr hwnd, String lpOperation, String lpFile, String lpParameters, String lpDirectory, ShowCommands nShowCmd);
        #endregion




        // Members

        internal ApplicationStartupForm StartupForm;
        /// <summary>
        /// Taken from the startup form; SetFolderPaths reads index 1 as the assembly folder when
        /// more than one argument is present.
        /// </summary>
        internal string[] StartupArgs;
        /// <summary>
        /// Set by ExitApplication just before it asks the startup form to exit.
        /// </summary>
        internal bool ExitingApplication;

        internal ApplicationImages Images;
        /// <summary>
        /// Created in StartApplication; its license check gates both startup and every
        /// ReloadCADInterface.
        /// </summary>
        internal ApplicationLicensing Licensing;
        /// <summary>
        /// Host message channel, created only by ReplyToDLL; while it is null SendMessage returns
        /// an empty string and PostMessage does nothing.
        /// </summary>
        internal ApplicationMessages Messages;
        internal ApplicationSettings Settings;
        /// <summary>
        /// Created only in DLL mode; LoadCADInterface and the reload methods read it first and fall
        /// back to Settings, so they depend on DLL-mode startup.
        /// </summary>
        internal ApplicationUserSettings UserSettings;

        /// <summary>
        /// Toolbars, TreeViews, Keyin, Browser and TabList are created only in DLL mode and
        /// replaced with new instances on every ReloadCADInterface.
        /// </summary>
        internal APP.Bradelio.Toolbars.Toolbars Toolbars;
        internal APP.Bradelio.TreeViews.TreeViews TreeViews;
        internal Form ChildForm;
        /// <summary>
        /// Offset measured by GetMicroStationClientAreaOrigin during LoadCADInterface and
        /// subtracted from positions in GetChildLocation.
        /// </summary>
        internal Point MicroStationClientAreaOrigin;
        internal APP.Bradelio.Keyin.KeyinDialog Keyin;
        internal APP.Bradelio.Browser.BrowserForm Browser;
        internal APP.Bradelio.TabList.TabListForm TabList;
        internal APP.Bradelio.Buttons.Buttons Buttons;
        internal APP.Bradelio.AppStarter.AppStarterForm AppStarter;

        internal APP.Bradelio.Editor.EditorForm Editor;
        
        /// <summary>
        /// True only when the host answers the IsTwoApplicationWindows query with the exact string
        /// True.
        /// </summary>
        internal bool IsTwoApplicationWindows;

        /// <summary>
        /// ExpandFilePath and ExpandFolderPath resolve ../ prefixes against this folder;
        /// SetFolderPaths fills it together with AssemblyRootFolderPath and RootFolderPath.
        /// </summary>
        internal string AssemblyFolderPath = "";
        internal string AssemblyRootFolderPath = "";
        /// <summary>
        /// Folder of the loaded assembly, set by SetFolderPaths; also the fallback for
        /// AssemblyFolderPath.
        /// </summary>
        internal string CacheFolderPath = "";
        internal string TempFolderPath;
        internal string RootFolderPath = "";
        internal string StartupFolderPath;
        
        internal string LicenseText = "";
        internal string LicenseFilePath = "";

        /// <summary>
        /// AllowUserEdit and AllowUserExit are read from Settings in LoadCADInterface; a
        /// distributed license that is not unlocked forces AllowUserEdit to false.
        /// </summary>
        internal bool AllowUserEdit = true;
        internal bool AllowUserExit = true;
        
        /// <summary>
        /// RootFolderPath plus /UI in forward slashes; images always load from here and it is the
        /// last fallback for BRADELIO_UI_DIR.
        /// </summary>
        internal string PrimaryUIFolder = "";
        internal string ConfigFilePath = "";

        /// <summary>
        /// Selects DLL mode, in which Startup replies to HandleToDLL and StartApplication builds
        /// the full CAD interface.
        /// </summary>
        internal bool StartedFromDLL;
        internal IntPtr HandleToDLL;

        internal string BRADELIO_UI_DIR = "";
        internal string BRADELIO_UI_DISABLE_EDIT = "";
        internal string BRADELIO_UI_DISABLE_EXIT = "";
        internal string CommandsFolderPath = "";

        /// <summary>
        /// Resolved in LoadCADInterface from user settings, then application settings, else false.
        /// </summary>
        internal bool ShowShortcuts = false;

        /// <summary>
        /// Resolved in LoadCADInterface from user settings, then application settings, else true.
        /// </summary>
        internal bool UseAutohide = true;

        /// <summary>
        /// Forced to false by LoadCADInterface whenever AllowUserEdit is false.
        /// </summary>
        internal bool EditMode = false;

        internal string AppStartName = "";

        /// <summary>
        /// Checked only when DLL mode is off: true shows the app starter form, false shows the
        /// editor.
        /// </summary>
        internal bool AppStarterStarted = false;

        /// <summary>
        /// Host platform name; the value ustn07 makes LoadCADInterface send an extra keyin before
        /// and after the windows load.
        /// </summary>
        internal string CadPlatform = "";

        /// <summary>
        /// These flags choose between host-side config expansion and Workspace expansion, and which
        /// half of a dual command string is used.
        /// </summary>
        internal bool IsMicroStation = false;
        internal bool IsAutocad = false;

        /// <summary>
        /// Used for config lookups and expansion when IsMicroStation is false.
        /// </summary>
        internal APP.WorkspaceEditor.Objects.Workspace Workspace;

        internal string ActiveToolbarsList = "";
        internal string ActiveTreeViewsList = "";

        internal string StartupLogPath = "";

        /// <summary>
        /// Once true, AppendToStartupLog writes nothing, so log output from later reloads is
        /// dropped.
        /// </summary>
        internal bool StartupLoggingFinished = false;

        // Methods

        #region Constructors and Destructors
        internal Application(ApplicationStartupForm startup_form) {
            // Only the startup form and its arguments are captured here; every other part is
            // created later by StartApplication.
            StartupForm = startup_form;

            StartupArgs = startup_form.Arguments;
        }
        #endregion

        /// <summary>
        /// ReplyToDLL must run first because it creates Messages; without it every SendMessage in
        /// StartApplication returns an empty string, so DLL mode would find no design file and
        /// exit.
        /// </summary>
        internal void Startup() {
            if (StartedFromDLL) {
                ReplyToDLL();
            }

            StartApplication();
        }

        /// <summary>
        /// Forwards to the startup form, whose counting StartApplication switches off and
        /// re-enables from settings only at the end of DLL-mode startup.
        /// </summary>
        internal void UpdateClickCount(string UIType, string UIPath) {
            StartupForm.UpdateClickCount(UIType, UIPath);
        }

        #region Start
        private void StartApplication() {
            // Click counting stays off through startup; only the DLL-mode branch turns it back on.
            StartupForm.ClickCountEnabled = false;

            // An empty reply, which is also what comes back while Messages is null, counts as not
            // connected; the result is only logged.
            string appwindow_handle = SendMessage("GetAppWindowHandle");
            bool connectedtocad = false;
            if (appwindow_handle != "") {
                connectedtocad = true;
            }

            AppendToStartupLog("Connected to CAD: [" + connectedtocad.ToString().Trim() + "]" + "\r\n");
            AppendToStartupLog("CAD Application Handle: [" + appwindow_handle + "]" + "\r\n");



            AppendToStartupLog("\r\n\r\n");

            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog(" BradeLio UI Startup Log" + "\r\n");
            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("\r\n");

            AppendToStartupLog("Log File Path: " + this.StartupLogPath + "\r\n");

            AppendToStartupLog("\r\n");

            // Get the modified date of the log file....
            try {
                // A failure reading the log file's date is written into the log instead of
                // stopping startup.
                System.IO.FileInfo logfile = new System.IO.FileInfo(this.StartupLogPath);

                AppendToStartupLog("Log File Date: " + logfile.LastWriteTime.ToString() + "\r\n");
            } catch (Exception ex) {
                AppendToStartupLog("Log File Date: " + ex.Message + "\r\n");
            }
            AppendToStartupLog("\r\n");



            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("-- Application Info" + "\r\n");
            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("\r\n");

            AppendToStartupLog("Cache Folder: " + this.CacheFolderPath + "\r\n");
            AppendToStartupLog("\r\n");

            AppendToStartupLog("Version: " + VersionInformation.FullVersion + "\r\n");
            AppendToStartupLog("\r\n");


            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("-- Application Folder Paths" + "\r\n");
            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("\r\n");

            AppendToStartupLog("Assembly Folder Path: " + this.AssemblyFolderPath + "\r\n");
            AppendToStartupLog("\r\n");

            AppendToStartupLog("Assembly Root Folder Path: " + this.AssemblyRootFolderPath + "\r\n");
            AppendToStartupLog("\r\n");

            AppendToStartupLog("Root Folder Path: " + this.RootFolderPath + "\r\n");
            AppendToStartupLog("\r\n");



            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("-- License File" + "\r\n");
            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("\r\n");

            AppendToStartupLog("License File Path: ");

            // Licensing is built before any other part because an invalid license ends startup
            // right here.
            Licensing = new ApplicationLicensing(this);

            if (Licensing.ValidLicenseFileExists()) {
                AppendToStartupLog(Licensing.LicenseFilePath + "\r\n");
                AppendToStartupLog("\r\n");
            } else {
                AppendToStartupLog("{Valid License Not Found}" + "\r\n");
                AppendToStartupLog("\r\n");

                AppendToStartupLog("-- Unloading --" + "\r\n");
                // Without a valid license, DLL mode asks the host to unload only when
                // IsMicroStation is set; in DLL mode on another platform the method just returns,
                // and outside DLL mode the application exits.
                if (StartedFromDLL) {
                    if (IsMicroStation) {
                        SendAppKeyin("MDL UNLOAD BRADELIO.UI");
                    }
                } else {
                    ExitApplication();
                }

                return;
            }        

            AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            AppendToStartupLog("-- Start of Licensing Information" + "\r\n");
            AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            AppendToStartupLog(Licensing.LicenseInformation + "\r\n");
            AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            AppendToStartupLog("-- End of Licensing Information" + "\r\n");
            AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            AppendToStartupLog("\r\n");



            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("-- Application Settings" + "\r\n");
            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("\r\n");

            // Settings, Images and Editor are built in every mode that passes the license check,
            // so the editor exists whichever branch runs below.
            Settings = new ApplicationSettings(this);

            Images = new ApplicationImages(this);



            // Build the editor form.....



            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("-- Application Editor Settings" + "\r\n");
            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("\r\n");

            Editor = new APP.Bradelio.Editor.EditorForm(this);



            // The interface objects and UserSettings are created only in DLL mode;
            // LoadCADInterface calls into all of them.
            if (StartedFromDLL) {

                Toolbars = new Bradelio.Toolbars.Toolbars(this);

                TreeViews = new Bradelio.TreeViews.TreeViews(this);

                Browser = new Bradelio.Browser.BrowserForm(this);

                TabList = new Bradelio.TabList.TabListForm(this);

                Keyin = new Bradelio.Keyin.KeyinDialog(this);





                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("-- User Settings" + "\r\n");
                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("\r\n");

                UserSettings = new ApplicationUserSettings(this);

            }



            if (StartedFromDLL) {
                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("-- Host Environment" + "\r\n");
                AppendToStartupLog("======================================================================================" + "\r\n");



                AppendToStartupLog("\r\n");

                AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
                AppendToStartupLog("-- Start of Environment Variables" + "\r\n");
                AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
                // Each entry becomes a KEY = VALUE line and the lines are sorted with the default
                // comparer, so the log lists variables by name whatever order the environment
                // returns them in.
                IDictionary envvars = Environment.GetEnvironmentVariables();

                ArrayList arraylist = new ArrayList();
                foreach (DictionaryEntry de in envvars) {
                    string envvarline = de.Key.ToString() + " = " + de.Value.ToString() + "\r\n";

                    arraylist.Add(envvarline);
                }
                arraylist.Sort();

                foreach (string stringliteral in arraylist) {
                    AppendToStartupLog(stringliteral);
                }


                AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
                AppendToStartupLog("-- End of Environment Variables" + "\r\n");
                AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");

                AppendToStartupLog("\r\n");

                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("-- Host Application" + "\r\n");
                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("\r\n");

                AppendToStartupLog("Platform: [" + CadPlatform + "]");
                AppendToStartupLog(", IsMicroStation=" + IsMicroStation.ToString());
                AppendToStartupLog(", IsAutoCAD=" + IsAutocad.ToString());
                AppendToStartupLog("\r\n");
                AppendToStartupLog("\r\n");

                // An empty reply is treated as the host having closed, and startup exits instead
                // of building the windows.
                string currentfilepath = SendMessage("GetDesignFileFullPath");

                AppendToStartupLog("Current File Path: ");

                if (currentfilepath != "") {
                    AppendToStartupLog(currentfilepath + "\r\n");
                    AppendToStartupLog("\r\n");
                } else {
                    AppendToStartupLog("{CAD File Not Found}" + "\r\n");
                    AppendToStartupLog("\r\n");

                    AppendToStartupLog("-- CAD program may have aborted or been quickly closed --" + "\r\n");
                    AppendToStartupLog("-- Unloading --" + "\r\n");

                    ExitApplication();

                    return;
                }


                // The host window handle is read again here and later handed to the abort timer.
                string appwindow_handle2 = SendMessage("GetAppWindowHandle");
                AppendToStartupLog("Window Handle: " + appwindow_handle2 + "\r\n");
                AppendToStartupLog("\r\n");


                LoadCADInterface();



                // Logging is closed before FinishInitialization, so the LoadCADInterface calls
                // made by later reloads do not append to the startup log.
                StartupLoggingFinished = true;

                // We are finished, so tell the host that we are active....

                SendMessage("FinishInitialization");

                StartupForm.ClickCountEnabled = Settings.GetClickCountEnabled();
                StartupForm.ClickCountServer = Settings.GetClickCountServer().ToLower();

                // The timer receives the host window handle read just above.
                StartupForm.StartAbortTimer(appwindow_handle2);
            } else if (AppStarterStarted) {
                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("-- App Starter" + "\r\n");
                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("\r\n");

                AppStarter = new AppStarterForm(this);
                AppStarter.Show();
            } else {
                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("-- UI Editor" + "\r\n");
                AppendToStartupLog("======================================================================================" + "\r\n");
                AppendToStartupLog("\r\n");

                Editor.Show();
            }

        }

        /// <summary>
        /// Does nothing outside DLL mode. A failure to build Messages is shown to the user but not
        /// rethrown, leaving Messages null so later host queries return empty strings.
        /// </summary>
        internal void ReplyToDLL() {
           
            if (!StartedFromDLL) { return; }
            
            

            try {
                Messages = new ApplicationMessages(this, HandleToDLL);
                
            } catch(System.Exception ex) {
                MessageBox.Show("Unable to respond to dll:\n\n" + ex.Message);

            }

        }

        /// <summary>
        /// Derives the folder paths from the assembly location and the startup arguments. Example:
        /// a folder X/Program (any case) gets AssemblyRootFolderPath X and RootFolderPath X, while
        /// X/Y/bin gets AssemblyRootFolderPath X/Y and RootFolderPath X. A failure in either of the
        /// first two steps shows a message and stops, leaving the later paths unset.
        /// </summary>
        internal void SetFolderPaths() {
            try {
                BRIVABEX.Helpers.AssemblyHelper ah = new AssemblyHelper();

                System.IO.FileInfo fiDLL = new System.IO.FileInfo(ah.GetAssembly().Location);

                CacheFolderPath = fiDLL.DirectoryName;
            } catch (System.Exception ex) {
                MessageBox.Show("Unable to determine cache folder path:\n\n" + ex.Message);
                return;
            }

            try {
                // Argument index 1 overrides the assembly folder; with one or no argument the
                // cache folder is used.
                if (StartupArgs.Length > 1) {
                    AssemblyFolderPath = StartupArgs[1];
                } else {
                    AssemblyFolderPath = CacheFolderPath;
                }
            } catch (System.Exception ex) {
                MessageBox.Show("Unable to determine assembly folder path:\n\n" + ex.Message);
                return;
            }
            

            try {

                DirectoryInfo dinfo = new DirectoryInfo(AssemblyFolderPath);

                AssemblyRootFolderPath = dinfo.Parent.FullName;

                if (dinfo.Name.ToUpper() == "PROGRAM") {
                    RootFolderPath = AssemblyRootFolderPath;
                } else {
                    // The grandparent lookup throws when the folder sits too near a drive root;
                    // the catch then reuses AssemblyRootFolderPath.
                    RootFolderPath = dinfo.Parent.Parent.FullName;
                }
            } catch {
                RootFolderPath = AssemblyRootFolderPath;
            }
            

            try {
                // Trailing slashes and backslashes are removed from all three paths.
                AssemblyFolderPath = AssemblyFolderPath.TrimEnd(new char[] { '/', '\\' });
                AssemblyRootFolderPath = AssemblyRootFolderPath.TrimEnd(new char[] { '/', '\\' });
                RootFolderPath = RootFolderPath.TrimEnd(new char[] { '/', '\\' });

            } catch { }
        }
        #endregion



        /// <summary>
        /// Each window is null-checked because these objects exist only after DLL-mode startup;
        /// toolbars are left showing here.
        /// </summary>
        internal void HideAllCommandWindows() {
            if (TabList != null) {
                TabList.Hide();
            }

            if (Browser != null) {
                Browser.Hide();
            }

            if (TreeViews != null) {
                TreeViews.HideTreeViews();
            }
        }

        /// <summary>
        /// Hides the same windows as HideAllCommandWindows and also the toolbars.
        /// </summary>
        internal void HideCADInterface() {

            HideAllCommandWindows();

            if (Toolbars != null) {
                Toolbars.HideToolbars();
            }

        }

        #region Interface Windows
        /// <summary>
        /// Reads display settings, resolves the UI folder, sets the edit and exit permissions,
        /// measures the host window, then loads images and each interface object in turn. It needs
        /// UserSettings, Keyin, Browser, TabList, Toolbars and TreeViews to exist, which only
        /// DLL-mode startup and ReloadCADInterface provide. Each setting is looked up in user
        /// settings first, with application settings as the fallback.
        /// </summary>
        internal void LoadCADInterface() {

            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("-- Load CAD Interface" + "\r\n");
            AppendToStartupLog("======================================================================================" + "\r\n");
            AppendToStartupLog("\r\n");

            // For the ustn07 platform the same keyin is sent here and again after all windows have
            // loaded.
            if (CadPlatform == "ustn07") {
                SendAppKeyin("DMSG CLOSEDIALOG -79;DIALOG TOOLSETTINGS");
            }

            // Keyin

			bool showkeyin = false;
			// The user setting wins when present; only when GetKeyinEnabledStatus reports no user
			// value is the application setting consulted.
			if (!UserSettings.GetKeyinEnabledStatus(ref showkeyin)) {
				Settings.GetKeyinEnabledStatus(ref showkeyin);
			}

            AppendToStartupLog("Keyin Window: " + showkeyin.ToString() + "\r\n");
            AppendToStartupLog("\r\n");

            
			if (showkeyin) {
				// The host receives the keyin choice as flag 1 or 0.
				SendMessage("SetKeyinEnabledFlag:1");
            } else {
				SendMessage("SetKeyinEnabledFlag:0");
			}



            // Shortcuts
			ShowShortcuts = false;
			// When neither settings source holds ShowShortcuts, it is set explicitly to false.
			if (!UserSettings.GetSettingValueAsBool("ShowShortcuts", ref ShowShortcuts)) {
				if (!Settings.GetSettingValueAsBool("ShowShortcuts", ref ShowShortcuts)) {
					ShowShortcuts = false;
				}
			}
			
			AppendToStartupLog("Show Shortcuts: " + ShowShortcuts.ToString() + "\r\n");
			AppendToStartupLog("\r\n");


            // Auto Hide
            UseAutohide = true;
            // When neither settings source holds UseAutohide, it is set explicitly to true.
            if (!UserSettings.GetSettingValueAsBool("UseAutohide", ref UseAutohide)) {
                if (!Settings.GetSettingValueAsBool("UseAutohide", ref UseAutohide)) {
                    UseAutohide = true;
                }
            }

            AppendToStartupLog("Use Autohide: " + UseAutohide.ToString() + "\r\n");
            AppendToStartupLog("\r\n");




            // create the default ui path...

            BRADELIO_UI_DIR = ExpandConfigValue("BRADELIO_UI_DIR");


            // The UI folder is chosen in order: the BRADELIO_UI_DIR config value, then the
            // platform's UI folders from settings, then this RootFolderPath/UI folder, which must
            // exist or loading stops with a message.
            PrimaryUIFolder = RootFolderPath + "/UI";
            PrimaryUIFolder = PrimaryUIFolder.Replace("\\", "/");

            BRADELIO_UI_DIR = BRADELIO_UI_DIR.Trim();
			if (BRADELIO_UI_DIR.Length <= 0) {

                if (IsAutocad) {
                    BRADELIO_UI_DIR = Settings.GetAcadUIFolders();
                } else {
                    BRADELIO_UI_DIR = Settings.GetUstnUIFolders();
                }
            
                // The return below leaves every interface window unloaded.
                if (BRADELIO_UI_DIR.Length <= 0) {
                    BRADELIO_UI_DIR = PrimaryUIFolder;

                    if (!Directory.Exists(BRADELIO_UI_DIR)) {
                        MessageBox.Show("Unable to load interface.  BRADELIO_UI_DIR undefined.");
                        return;
                    }
                }
            }

            BRADELIO_UI_DIR = BRADELIO_UI_DIR.Trim();
            BRADELIO_UI_DIR = BRADELIO_UI_DIR.Replace("\\", "/");



            BRADELIO_UI_DIR = BRADELIO_UI_DIR.TrimEnd(new char[] { '/' });

            AppendToStartupLog("BRADELIO_UI_DIR: " + BRADELIO_UI_DIR + "\r\n");
            AppendToStartupLog("\r\n");



            // With edit disallowed, EditMode is also switched off below.
            AllowUserEdit = Settings.GetAllowUserEdit();

            if (Licensing.DistributedVersion && !Licensing.DistributedVersionUnlocked) {
                AllowUserEdit = false;
            }

            AppendToStartupLog("Allow User Edit: " + AllowUserEdit.ToString() + "\r\n");
            AppendToStartupLog("\r\n");

            if (!AllowUserEdit) {
                EditMode = false;
            }





            AllowUserExit = Settings.GetAllowUserExit();
            AppendToStartupLog("Allow User Exit: " + AllowUserExit.ToString() + "\r\n");
            AppendToStartupLog("\r\n");




            // A failure here is shown to the user, and loading continues with whatever values
            // these fields already hold.
            try {
                MicroStationClientAreaOrigin = GetMicroStationClientAreaOrigin();

                // Only the exact reply True sets the flag; any other reply, including an empty
                // one, clears it.
                if (SendMessage("IsTwoApplicationWindows") == "True") {
                    IsTwoApplicationWindows = true;
                } else {
                    IsTwoApplicationWindows = false;
                }
            } catch (Exception ex) {
                MessageBox.Show("Unable to retrieve settings:\n\n" + ex.Message);
            }

            AppendToStartupLog("Two Application Windows: " + IsTwoApplicationWindows.ToString() + "\r\n");
            AppendToStartupLog("\r\n");



            try {
                Images.ImagesFolderPath = "";
                // Images always load from RootFolderPath/UI, even when BRADELIO_UI_DIR points
                // elsewhere.
                Images.LoadImagesFolder(PrimaryUIFolder);

            } catch (Exception ex) {
                MessageBox.Show("Exception loading images:\n\n" + ex.Message);
            }

            AppendToStartupLog("Images Folder Path: " + Images.ImagesFolderPath + "\r\n");
            AppendToStartupLog("\r\n");



            // The five interface objects load only after images, BRADELIO_UI_DIR and the
            // permission flags are set.
            Keyin.LoadKeyin();
            Browser.LoadBrowser();
            TabList.LoadTabList();

            Toolbars.LoadToolbars();
            TreeViews.LoadTreeViews();

            // The host window is then focused, brought to the top and refreshed.
            SendMessage("AppWindowFocus");
            SendMessage("AppWindowTop");
            SendMessage("AppWindowRefresh");

            if (CadPlatform == "ustn07") {
                SendAppKeyin("DMSG CLOSEDIALOG -79;DIALOG TOOLSETTINGS");
            }

        }

        /// <summary>
        /// An argument of -1 keeps the host's current application window.
        /// </summary>
        internal void ReloadCADInterface() {
            ReloadCADInterface(-1);
        }

        /// <summary>
        /// Tears down and rebuilds the whole interface. The license is rechecked first with the
        /// same unload or exit rules as startup. Each close is wrapped separately so one failing
        /// window does not stop the rest from closing. The host is then told to clear its interface
        /// objects, both settings documents are reread, a non-negative appwindow is sent to the
        /// host, and fresh interface objects are created before LoadCADInterface runs again.
        /// </summary>
        internal void ReloadCADInterface(int appwindow) {
			if (!Licensing.ValidLicenseFileExists()) {
				MessageBox.Show("Invalid license file.  Unable to reload application.");

				if (StartedFromDLL) {
					if (IsMicroStation) {
                        SendAppKeyin("MDL UNLOAD BRADELIO.UI");
					}
                } else {
                    ExitApplication();
                }

				return;
			}



            SendMessage("AppWindowFocus");
            SendMessage("AppWindowTop");


            try {
                TreeViews.CloseTreeViews();
            } catch { }

            try {
                Toolbars.CloseToolbars();
            } catch { }

            try {
                Browser.Close();
            } catch { }

            try {
                TabList.Close();
            } catch { }

            try {
                Keyin.Close();
            } catch { }


            SendMessage("ClearInterfaceObjects");



            Settings.LoadSettingsDocuments();

			UserSettings.LoadSettingsDocument();

			if (appwindow >= 0) {
                SendMessage("SetApplicationWindow:" + appwindow.ToString().Trim());
            }



            SendMessage("AppWindowFocus");



            // The new instances replace the closed ones, and LoadCADInterface needs all five.
            Toolbars = new Bradelio.Toolbars.Toolbars(this);

            TreeViews = new Bradelio.TreeViews.TreeViews(this);

            Browser = new Bradelio.Browser.BrowserForm(this);

            TabList = new Bradelio.TabList.TabListForm(this);

            Keyin = new Bradelio.Keyin.KeyinDialog(this);



            LoadCADInterface();
        }

        /// <summary>
        /// Restores saved window positions, writes the user settings, then rebuilds the interface.
        /// </summary>
        internal void ReloadCADInterfacePositions() {

			if (Browser != null) {
				Browser.RestorePosition();
			}

			if (TabList != null) {
				TabList.RestorePosition();
			}

			if (Toolbars != null) {
				Toolbars.RestorePositions();
			}

			if (TreeViews != null) {
				TreeViews.RestorePositions();
			}



			// The save happens before the reload because ReloadCADInterface rereads the settings
			// documents.
			UserSettings.Save();

			ReloadCADInterface();
		}
		#endregion

        /// <summary>
        /// ExitingApplication is set before the startup form is told to exit.
        /// </summary>
        internal void ExitApplication() {
            ExitingApplication = true;
            StartupForm.ExitApplication();
        }




        #region Auxiliary Functions

#region Dual Command Strings
        internal string GetCommandFromDualCommandString(string command_string) {

			string returnstring = "";

			try {
                int ustnstart = command_string.ToUpper().IndexOf("@USTN=");
                if (ustnstart < 0) {
                    ustnstart = command_string.ToUpper().IndexOf("@USTN:");
                }

                int acadstart = command_string.ToUpper().IndexOf("@ACAD=");
                if (acadstart < 0) {
                    acadstart = command_string.ToUpper().IndexOf("@ACAD:");
                }



                // A string with no marker applies to every platform unchanged apart from trimming.
                if (ustnstart < 0 && acadstart < 0) {
                    return command_string.Trim();
                }



                string ustncommand = "";
                string acadcommand = "";

                if (ustnstart >= 0 && acadstart >= 0) {
                    if (ustnstart < acadstart) {
                        try {
                            ustncommand = command_string.Substring(ustnstart + 6, acadstart - (ustnstart + 6));
                        } catch {
                        }

                        try {
                            acadcommand = command_string.Substring(acadstart + 6);
                        } catch {
                        }
                    } else {
                        try {
                            acadcommand = command_string.Substring(acadstart + 6, ustnstart - (acadstart + 6));
                        } catch {
                        }

                        try {
                            ustncommand = command_string.Substring(ustnstart + 6);
                        } catch {
                        }
                    }
                } else {
                    // With only one marker present, the other platform gets an empty command.
                    if (ustnstart >= 0) {
                        try {
                            ustncommand = command_string.Substring(ustnstart + 6);
                        } catch {
                        }
                    } else if (acadstart >= 0) {
                        try {
                            acadcommand = command_string.Substring(acadstart + 6);
                        } catch {
                        }
                    }
                }



                // When IsAutocad is false the USTN part is used; any exception while parsing
                // yields an empty string.
                if (IsAutocad) {
                    returnstring = acadcommand;
                } else {
                    returnstring = ustncommand;
                }

            } catch {
                returnstring = "";
            }

            return returnstring.Trim();
        }
#endregion


        /// <summary>
        /// Commands that come out empty, including a dual string with no part for this platform,
        /// are dropped; the rest are config-expanded and posted to the host, which returns no reply
        /// to the caller.
        /// </summary>
        internal void SendAppKeyin(string command_string) {
            string key = GetCommandFromDualCommandString(command_string);

            key = key.Trim();
            if (key == "") { return; }

            key = ExpandConfigExpression(key);

            PostMessage("SendAppKeyin:" + key);
        }



		/// <summary>
		/// Turns a path relative to AssemblyFolderPath into a full forward-slash path. Paths
		/// containing a colon, or starting with // once backslashes are turned into slashes, are
		/// returned as they are. Leading slashes are then stripped and up to five leading ../
		/// segments each climb one parent; the prefix lengths 3, 6, 9, 12 and 15 are their
		/// character counts. Example: with AssemblyFolderPath C:\a\b\c, '../../x' climbs to C:\a
		/// and yields 'C:/a/x'. Any exception returns an empty string.
		/// </summary>
		internal string ExpandFilePath(string file_path) {
			string returnpath = "";

			try {
				file_path = file_path.Replace("\\", "/");
				file_path = file_path.Trim();
				file_path = file_path.TrimEnd(new char[] { '/' });
				file_path = file_path.Trim();

                if (file_path.IndexOf(":") >= 0) {
                    return file_path;
                }

                if (file_path.StartsWith("//")) {
                    return file_path;
                }




                file_path = file_path.Trim();
                file_path = file_path.TrimStart(new char[] { '/' });
                file_path = file_path.Trim();

                DirectoryInfo dinfo = new System.IO.DirectoryInfo(this.AssemblyFolderPath);
                string expandedfilepath = "";

                // Longer prefixes are tested first because a shorter ../ prefix would also match
                // them.
                if (file_path.StartsWith("../../../../../")) {
                    expandedfilepath = dinfo.Parent.Parent.Parent.Parent.Parent.FullName;

                    if (file_path.Length > 15) {
                        expandedfilepath = expandedfilepath + "/" + file_path.Substring(15);
                    }
                } else if (file_path.StartsWith("../../../../")) {
					expandedfilepath = dinfo.Parent.Parent.Parent.Parent.FullName;

					if (file_path.Length > 12) {
						expandedfilepath = expandedfilepath + "/" + file_path.Substring(12);
					}
				} else if (file_path.StartsWith("../../../")) {
					expandedfilepath = dinfo.Parent.Parent.Parent.FullName;

					if (file_path.Length > 9) {
						expandedfilepath = expandedfilepath + "/" + file_path.Substring(9);
					}
				} else if (file_path.StartsWith("../../")) {
					expandedfilepath = dinfo.Parent.Parent.FullName;

					if (file_path.Length > 6) {
						expandedfilepath = expandedfilepath + "/" + file_path.Substring(6);
					}
				} else if (file_path.StartsWith("../")) {
					expandedfilepath = dinfo.Parent.FullName;

					if (file_path.Length > 3) {
						expandedfilepath = expandedfilepath + "/" + file_path.Substring(3);
					}
				} else {
                    // A path with no ../ prefix is joined to the assembly folder itself.
                    expandedfilepath = dinfo.FullName + "/" + file_path;
                }
				
				expandedfilepath = expandedfilepath.Replace("\\", "/");
				expandedfilepath = expandedfilepath.Trim();
				expandedfilepath = expandedfilepath.TrimEnd(new char[] { '/' });
				expandedfilepath = expandedfilepath.Trim();

				return expandedfilepath;

			}
			catch {
			}

			return returnpath;
		}

		/// <summary>
		/// Uses the same ../ climbing as ExpandFilePath, but has no colon or // check, keeps
		/// leading slashes, and returns a path without a ../ prefix unchanged instead of joining it
		/// to the assembly folder. Example: '../ui' with AssemblyFolderPath C:\a\b gives 'C:/a/ui'.
		/// Any exception returns an empty string.
		/// </summary>
		internal string ExpandFolderPath(string folder_path) {
			string returnpath = "";

			try {
				folder_path = folder_path.Replace("\\", "/");
				folder_path = folder_path.Trim();
				folder_path = folder_path.TrimEnd(new char[] { '/' });
				folder_path = folder_path.Trim();

				DirectoryInfo dinfo = new System.IO.DirectoryInfo(this.AssemblyFolderPath);
				string expandedfolderpath = "";

                if (folder_path.StartsWith("../../../../../")) {
                    expandedfolderpath = dinfo.Parent.Parent.Parent.Parent.Parent.FullName;

                    if (folder_path.Length > 15) {
                        expandedfolderpath = expandedfolderpath + "/" + folder_path.Substring(15);
                    }
                }
                else if (folder_path.StartsWith("../../../../")) {
					expandedfolderpath = dinfo.Parent.Parent.Parent.Parent.FullName;

					if (folder_path.Length > 12) {
						expandedfolderpath = expandedfolderpath + "/" + folder_path.Substring(12);
					}
				}
				else if (folder_path.StartsWith("../../../")) {
					expandedfolderpath = dinfo.Parent.Parent.Parent.FullName;

					if (folder_path.Length > 9) {
						expandedfolderpath = expandedfolderpath + "/" + folder_path.Substring(9);
					}
				}
				else if (folder_path.StartsWith("../../")) {
					expandedfolderpath = dinfo.Parent.Parent.FullName;

					if (folder_path.Length > 6) {
						expandedfolderpath = expandedfolderpath + "/" + folder_path.Substring(6);
					}
				}
				else if (folder_path.StartsWith("../")) {
					expandedfolderpath = dinfo.Parent.FullName;

					if (folder_path.Length > 3) {
						expandedfolderpath = expandedfolderpath + "/" + folder_path.Substring(3);
					}
                } else {
                    expandedfolderpath = folder_path;
                }
				
				expandedfolderpath = expandedfolderpath.Replace("\\", "/");
				expandedfolderpath = expandedfolderpath.Trim();
				expandedfolderpath = expandedfolderpath.TrimEnd(new char[] { '/' });
				expandedfolderpath = expandedfolderpath.Trim();

				return expandedfolderpath;

			}
			catch {
			}

			return returnpath;
		}



		/// <summary>
		/// Opens the log in append mode for each entry and closes it again, swallowing any write
		/// error; does nothing once StartupLoggingFinished is set.
		/// </summary>
		internal void AppendToStartupLog(string log_entry) {
            if (StartupLoggingFinished) {
                return;
            }

            try {
                System.IO.StreamWriter swriter = new System.IO.StreamWriter(this.StartupLogPath, true);
                swriter.Write(log_entry);
                swriter.Flush();
                swriter.Close();
            } catch {
            }
		}

        /// <summary>
        /// Expands config references in the string and hands the result to the shell's open verb
        /// with SW_SHOW; an empty string does nothing.
        /// </summary>
        internal void Run(string run_string) {
            if (run_string == "") { return; }

            string file_path = ExpandConfigExpression(run_string);

            ShellExecute(IntPtr.Zero, "open", file_path, "", "", ShowCommands.SW_SHOW);
        }

        /// <summary>
        /// Any exception from setting Location is swallowed.
        /// </summary>
        internal void SetAbsoluteLocation(Form form, int x, int y) {
            try {
                form.Location = new Point(x, y);
            } catch { }
        }

        /// <summary>
        /// Converts a form's screen position into an offset from the nearest corner of the host
        /// application window and reports that corner in anchor. The horizontal choice adds 1 for
        /// left or 2 for right and the vertical choice adds 4 for top or 8 for bottom, giving 5, 6,
        /// 9 or 10; ties go to left and top. Example: window 0,0 to 1000,800 and a form at 900,50
        /// sized 80x40 give a left gap of 900 against a right gap of 20, so right (2) with x 20,
        /// and a top gap of 50 against a bottom gap of 710, so top (+4); that makes 6, TopRight,
        /// and the result (20, 50).
        /// </summary>
        internal Point GetAnchoredLocation(Form form, ref string anchor) {
            Point returnpoint = new Point(0, 0);
            anchor = "None";

            int relative_x = 0;
            int relative_y = 0;

            int anchor_setting = 0;


            try {
                // A null form gives (0,0) with anchor None.
                if (form == null) { throw new System.Exception(); }

                Rectangle appwindow_rect = StringHelper.ToRectangle(SendMessage("GetAppWindowRect"));

                Rectangle form_rect = new Rectangle(form.Location, form.Size);

                returnpoint = new Point(form_rect.Left, form_rect.Top);

                // A form lying wholly beyond any edge of the window jumps to the catch, which
                // returns its absolute location with anchor None.
                if (form_rect.Bottom < appwindow_rect.Top) { throw new System.Exception(); }
                if (form_rect.Right < appwindow_rect.Left) { throw new System.Exception(); }
                if (form_rect.Top > appwindow_rect.Bottom) { throw new System.Exception(); }
                if (form_rect.Left > appwindow_rect.Right) { throw new System.Exception(); }



                int left_change = form_rect.Left - appwindow_rect.Left;
                int right_change = appwindow_rect.Right - form_rect.Right;

                if (left_change <= right_change) {
                    anchor_setting = 1;
                    relative_x = form_rect.Left - appwindow_rect.Left;
                } else {
                    anchor_setting = 2;
                    relative_x = appwindow_rect.Right - form_rect.Right;
                }



                int top_change = form_rect.Top - appwindow_rect.Top;
                int bottom_change = appwindow_rect.Bottom - form_rect.Bottom;

                if (top_change <= bottom_change) {
                    anchor_setting += 4;
                    relative_y = form_rect.Top - appwindow_rect.Top;
                } else {
                    anchor_setting += 8;
                    relative_y = appwindow_rect.Bottom - form_rect.Bottom;
                }


                switch (anchor_setting) {
                    case 5:
                        anchor = "TopLeft";
                        break;
                    case 6:
                        anchor = "TopRight";
                        break;
                    case 9:
                        anchor = "BottomLeft";
                        break;
                    case 10:
                        anchor = "BottomRight";
                        break;
                }


                returnpoint = new Point(relative_x, relative_y);
            } catch {
            }

            return returnpoint;
        }

        /// <summary>
        /// Reverses GetAnchoredLocation: a BOTTOM anchor measures y up from the window's bottom
        /// edge and a RIGHT anchor measures x in from its right edge, each less the form's size.
        /// Example: TopRight with (20, 50), window 0,0 to 1000,800 and a form width of 80 give x =
        /// 1000 - 20 - 80 = 900 and y = 50, the original position.
        /// </summary>
        internal void SetAnchoredLocation(Form form, string anchor, int x, int y) {
            int new_x = 0;
            int new_y = 0;




            try {
                if (form == null) { throw new System.Exception(); }

                anchor = anchor.Trim().ToUpper();
                // Anchor None jumps to the catch with x and y already stored, so the form is
                // placed at those absolute coordinates; any other failure leaves (0,0).
                if (anchor == "NONE") {
                    new_x = x;
                    new_y = y;

                    throw new System.Exception();
                }

                Rectangle appwindow_rect = StringHelper.ToRectangle(SendMessage("GetAppWindowRect"));


                // Anchors that do not start with BOTTOM or end with RIGHT fall back to the top and
                // left edges.
                if (anchor.StartsWith("BOTTOM")) {
                    new_y = appwindow_rect.Bottom - y - form.Height;
                } else {
                    new_y = appwindow_rect.Top + y;
                }

                if (anchor.EndsWith("RIGHT")) {
                    new_x = appwindow_rect.Right - x - form.Width;
                } else {
                    new_x = appwindow_rect.Left + x;
                }



            } catch {
            }


            form.Location = new Point(new_x, new_y);
        }

        /// <summary>
        /// Returns the form's location minus the host window location; a null form gives (0,0).
        /// </summary>
        internal Point GetRelativeLocation(Form form) {
            Point returnpoint = new Point(0, 0);

            try {
                if (form == null) { throw new System.Exception(); }

                Point appwindow_location = StringHelper.ToPoint(SendMessage("GetAppWindowLocation"));

                returnpoint = form.Location;
                returnpoint.X = returnpoint.X - appwindow_location.X;
                returnpoint.Y = returnpoint.Y - appwindow_location.Y;
            } catch {
            }

            return returnpoint;
        }

        /// <summary>
        /// Adds the host window location back onto an offset such as one from GetRelativeLocation
        /// and places the form there; a null form is ignored.
        /// </summary>
        internal void SetRelativeLocation(Form form, int x, int y) {
            try {
                if (form == null) { return; }

                Point appwindow_location = StringHelper.ToPoint(SendMessage("GetAppWindowLocation"));



                try {
                    x = x + appwindow_location.X;
                    y = y + appwindow_location.Y;
                } catch {
                    x = 0;
                    y = 0;
                }

                SetAbsoluteLocation(form, x, y);
            } catch { }
        }

        /// <summary>
        /// Asks the host for the form's window location by handle, then subtracts both the host
        /// window location and MicroStationClientAreaOrigin to give a position inside the client
        /// area; a null form gives (0,0).
        /// </summary>
        internal Point GetChildLocation(Form form) {
            Point returnpoint = new Point(0, 0);

            try {
                if (form == null) { throw new System.Exception(); }

                Point appwindow_location = StringHelper.ToPoint(SendMessage("GetAppWindowLocation"));
                Point form_location = StringHelper.ToPoint(SendMessage("GetWindowLocation:" + form.Handle.ToString()));

                returnpoint.X = form_location.X - appwindow_location.X - MicroStationClientAreaOrigin.X;
                returnpoint.Y = form_location.Y - appwindow_location.Y - MicroStationClientAreaOrigin.Y;
            } catch {
            }

            return returnpoint;
        }

        internal void ShowChildForm(object form_object) {
        }

        internal void MenubarActivated() {
        }

        internal void ChildFormActivated() {
        }

        internal void ChildFormClosed() {
        }

        /// <summary>
        /// Switches the host to the other application window: a reply of 0 selects 1, any other
        /// reply selects 0, and the interface is then rebuilt.
        /// </summary>
        internal void ChangeScreen() {
            if (SendMessage("GetApplicationWindow") == "0") {
                ReloadCADInterface(1);
            } else {
                ReloadCADInterface(0);
            }
        }

        
        /// <summary>
        /// Measures the client area offset by showing a fully transparent 2x2 borderless form at
        /// 0,0, making it a child of the host window through SetAppWindowChild, and reading its
        /// position through GetRelativeLocation. The form is hidden afterwards, and a failure to
        /// create it returns (0,0).
        /// </summary>
        internal Point GetMicroStationClientAreaOrigin() {
            Point returnpoint = new Point(0, 0);

            Form blank_child_form;
            



            try {
                blank_child_form = new Form();

                blank_child_form.FormBorderStyle = FormBorderStyle.None;
                blank_child_form.Size = new Size(2, 2);
                blank_child_form.StartPosition = FormStartPosition.Manual;
                blank_child_form.Location = new Point(0, 0);
                blank_child_form.Opacity = 0;
            } catch {
                return returnpoint;
            }


            try {
                blank_child_form.Show();

                SendMessage("SetAppWindowChild:" + blank_child_form.Handle.ToString());

                Point location = GetRelativeLocation(blank_child_form);

                returnpoint.X = location.X;
                returnpoint.Y = location.Y;
            } catch {
            }


            try {
                blank_child_form.Hide();
                blank_child_form = null;
            } catch { }



            return returnpoint;
        }


        /// <summary>
        /// An empty name gives an empty string. With IsMicroStation set the host answers; otherwise
        /// the Workspace is asked, and with neither the name itself comes back.
        /// </summary>
        internal string GetConfigValue(string config_name) {
            if (config_name == "") { return ""; }


            if (IsMicroStation) {
                return SendMessage("GetConfigValue:" + config_name);
            }



            if (Workspace != null) {
                return Workspace.GetConfigValue(config_name);
            }

            return config_name;
        }

        /// <summary>
        /// With IsMicroStation set the host expands the value. With IsAutocad set the raw value is
        /// looked up and then expanded locally. With neither flag the name comes back unchanged.
        /// </summary>
        internal string ExpandConfigValue(string config_name) {
            if (config_name == "") { return ""; }

            if (IsMicroStation) {
                return SendMessage("ExpandConfigValue:" + config_name);
            }


            if (IsAutocad) {
                string expr = GetConfigValue(config_name);
                return ExpandConfigExpression(expr);
            }



            return config_name;
        }

        /// <summary>
        /// With IsMicroStation set, the host is asked only when a $( comes before some ), as in
        /// '$(ROOT)/ui'; any other string is returned unchanged. Otherwise, with a Workspace,
        /// !&lt;NAME&gt; is rewritten to $(NAME) before the Workspace expands it, so
        /// '!&lt;ROOT&gt;/ui' becomes '$(ROOT)/ui'; once one ordered pair is present, every !&lt;
        /// and every &gt; in the string is replaced.
        /// </summary>
        internal string ExpandConfigExpression(string config_expression) {
            if (config_expression == "") { return ""; }




            if (IsMicroStation) {
                int dollar_sign = config_expression.IndexOf("$(");
                int end_parenthesis = config_expression.IndexOf(")");

                if (dollar_sign >= 0 && end_parenthesis > dollar_sign) {
                    return SendMessage("ExpandConfigExpression:" + config_expression);
                }

                return config_expression;
            }




            if (Workspace != null) {
                int left_parenthesis = config_expression.IndexOf("!<");
                int right_parenthesis = config_expression.IndexOf(">");

                if (left_parenthesis >= 0 && right_parenthesis > left_parenthesis) {
                    config_expression = config_expression.Replace("!<", "$(");
                    config_expression = config_expression.Replace(">", ")");
                }

                return Workspace.ExpandConfigExpression(config_expression);
            }

            return config_expression;
        }


        /// <summary>
        /// Returns the host's reply string; with no Messages it returns an empty string, which
        /// callers treat as no answer.
        /// </summary>
        internal string SendMessage(string message) {
            if (Messages == null) { return ""; }

            int colonindex = message.IndexOf(":");
            if (colonindex >= 0) {
                string part1 = message.Substring(0, colonindex);
                string part2 = message.Substring(colonindex + 1);
            }

            return Messages.SendMessage(message);
        }

        /// <summary>
        /// Unlike SendMessage it hands no reply back to the caller, and it does nothing while
        /// Messages is null.
        /// </summary>
        internal void PostMessage(string message) {
            if (Messages == null) { return; }

            Messages.PostMessage(message);
        }
        #endregion

        #region Static APP Functionaility

        /// <summary>
        /// Window show states passed as ShellExecute's last argument; Run uses SW_SHOW, and several
        /// names share a value.
        /// </summary>
        public enum ShowCommands : int {
            SW_HIDE = 0,
            SW_SHOWNORMAL = 1,
            SW_NORMAL = 1,
            SW_SHOWMINIMIZED = 2,
            SW_SHOWMAXIMIZED = 3,
            SW_MAXIMIZE = 3,
            SW_SHOWNOACTIVATE = 4,
            SW_SHOW = 5,
            SW_MINIMIZE = 6,
            SW_SHOWMINNOACTIVE = 7,
            SW_SHOWNA = 8,
            SW_RESTORE = 9,
            SW_SHOWDEFAULT = 10,
            SW_FORCEMINIMIZE = 11,
            SW_MAX = 11
        }

        /// <summary>
        /// Walks upward from the file's folder until it finds a folder holding a UI.Menus
        /// subfolder, and returns that folder. Example: for C:\x\UI\Toolbars\a.xml with
        /// C:\x\UI\UI.Menus present, C:\x\UI\Toolbars is checked first and then C:\x\UI, which is
        /// returned. No match, or any exception, gives an empty string.
        /// </summary>
        internal string GetUIRootPath(string fullfilepath) {
            string returnpath = "";



            try {
                FileInfo fileinfo = new FileInfo(fullfilepath);



                DirectoryInfo dinfo = fileinfo.Directory;

                do {
                    if (Directory.Exists(dinfo.FullName + "\\" + "UI.Menus")) {
                        returnpath = dinfo.FullName.Trim();
                        break;
                    }

                    dinfo = dinfo.Parent;
                } while (dinfo != null);
            } catch {
            }


            return returnpath;
        }
        #endregion
    }
}
