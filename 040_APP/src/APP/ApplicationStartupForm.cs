using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;

namespace APP
{
    /// <summary>
    /// This is a borderless window placed at (-1000, -1000) and kept out of the taskbar. Closing it
    /// ends the message loop started in Main, and with it the process.
    /// </summary>
    public class ApplicationStartupForm : Form
    {

        [DllImport("user32.dll", EntryPoint = "GetWindowLong")]
        static extern IntPtr GetWindowLongPtr(IntPtr hWnd, int nIndex);

        internal Application App;
        internal string[] Arguments;
        internal bool ClickCountEnabled = false;
        internal string ClickCountServer = "";

        private bool FormInitialized = false;
        private Timer AbortTimer;
        private bool ReadyToExit = false;
        private IntPtr AbortCheckHwnd = System.IntPtr.Zero;
        private IntPtr IntPtrZero = new IntPtr(0);
        /// <summary>
        /// -6 is the Win32 GWL_HINSTANCE index, which asks for the window's instance handle.
        /// </summary>
        private int GWL_HINSTANCE = -6;

        private Dictionary<string, int> ClickCountDictionary;

        private System.ComponentModel.Container components;


        /// <summary>
        /// The order matters. Folder paths and StartedFromDLL must be set before the temp folder is
        /// created, and the log path depends on StartupFolderPath. CreateStartupLog also reads
        /// StartedFromDLL to decide whether to delete the old log.
        /// </summary>
        public ApplicationStartupForm(string[] args)
        {
            // Required for Windows Form Designer support
            InitializeComponent();
            this.Arguments = args;
            this.ClickCountDictionary = new Dictionary<string, int>();

            //Initialize the startup class.
            //Either DLL or EXE startup will be handled under this one class.
            //We start by creating a new Application class that we can
            //control from there.
            this.App = new Application(this);

            //Before calling application startup, we need to set the folder paths
            this.App.SetFolderPaths();

            //Set AppStarterStarted based on command line arguments
            SetStartedFromDLL();

            //Create the temp folder that will store the startup log
            CreateTempFolder();

            //Create the logging file
            CreateStartupLog();

            //Write to startup log
            App.AppendToStartupLog("Waiting for Startup Form...\r\n");

        }


        /// <summary>
        /// Startup runs on the first activation rather than in the constructor, so the message loop
        /// is already running when it starts.
        /// </summary>
        private void ApplicationStartupForm_Activated(object sender, System.EventArgs e)
        {
            //Fires only once when the form is first shown
            if (FormInitialized) { return; }
            FormInitialized = true;

            App.AppendToStartupLog("Starting application...\r\n");
            App.Startup();

        }


        #region "Startup Code"

        private void SetStartedFromDLL()
        {
            // When the executable starts, the first argument will be the ID
            // of the 'handle' to the client DLL. If the .exe is instead started
            // without any arguments, it was started manually (double-click).

            App.HandleToDLL = new System.IntPtr(0);
            App.StartedFromDLL = false;

            //See if we're using App Starter
            //Argument will look like this:
            //  APPSTARTER=CPJOB
            App.AppStarterStarted = false;

            try
            {
                if (App.StartupArgs.Length > 0)
                {
                    // "APPSTARTER=" is 11 characters, so the length test requires a non-empty name
                    // after it. For example, "APPSTARTER=CPJOB" gives an AppStartName of "CPJOB".
                    // The prefix match ignores case, but the name keeps its original case.
                    if (App.StartupArgs[0].Length > 11 && App.StartupArgs[0].ToUpper().StartsWith("APPSTARTER="))
                    {
                        App.AppStarterStarted = true;
                        App.AppStartName = App.StartupArgs[0].Substring(11);
                        // Returning here leaves StartedFromDLL false and HandleToDLL zero.
                        return;
                    }
                    else
                    {
                        // A non-numeric first argument throws here, and the empty catch leaves the
                        // defaults of not started from CAD and a zero handle.
                        App.HandleToDLL = new System.IntPtr(Int64.Parse(App.StartupArgs[0]));
                    }
                }

                //If the handle is not zero then the current .exe instance was started from CAD
                if (App.HandleToDLL != new System.IntPtr(0))
                {
                    App.StartedFromDLL = true;
                }
            }
            catch { }
        }


        internal void StartAbortTimer(string appwindow_hwnd_str)
        {
            //Start a timer that watches for the CAD process closing before the UI exe.
            //  All BRADELIO.UI windows run in a seperate process from the CAD
            //  environment. When a user closes a CAD file, there is no way for
            //  the UI process to know it has been closed unless the UI process
            //  checks to see if its paired CAD window is open.
            //      The value for appwindow_hwnd_str is only required for CAD
            //  environments that have more than one editor window open at the
            //  same time. All other environments don't use it and will pass in
            //  a value of "z"              
            long app_window_hwnd = -1;
            // A value that is not a number, such as the "z" passed by single-window environments,
            // leaves the handle at zero, so the timer only waits for ExitApplication and no
            // paired window is watched.
            if (!Int64.TryParse(appwindow_hwnd_str, out app_window_hwnd))
            {
                app_window_hwnd = 0;
            }
            AbortCheckHwnd = new System.IntPtr(app_window_hwnd);

            //Start
            AbortTimer = new Timer();
            AbortTimer.Interval = 1000; //1 second
            AbortTimer.Tick += new System.EventHandler(AbortTimer_Tick);
            AbortTimer.Start();
        }

        private void AbortTimer_Tick(object sender, System.EventArgs e)
        {
            //Check the paired window to see if CAD is running
            if (!ReadyToExit && AbortCheckHwnd != IntPtrZero)
            {
                // GetWindowLong returns zero when the handle no longer names a window, so a zero
                // instance handle is taken to mean the paired CAD window has closed. Once
                // ReadyToExit is set, whether here or through ExitApplication, the check is
                // skipped.
                if (GetWindowLongPtr(AbortCheckHwnd, GWL_HINSTANCE) == IntPtrZero)
                {
                    ReadyToExit = true;
                }
            }

            //Check to see if the app is ready to exit
            if (!ReadyToExit)
            {
                return;
            }

            //Stop the timer
            AbortTimer.Stop();
            // The timer is stopped and dropped before Close, so this exit sequence runs once.
            AbortTimer = null;

            //Hide all forms
            App.HideCADInterface();

            //Submit the click counts if needed
            if (ClickCountEnabled)
            {
                SubmitClickCountsToWebService();
            }

            //Close the disconnected UI
            this.Close();
        }

        private void SubmitClickCountsToWebService()
        {
            // With no server name, nothing is posted.
            if (ClickCountServer == "") return;

            try
            {
                //We post values in this format: 
                //  mac         = The MAC address of the user
                //  ui1         = The UI type and path of the first item
                //  v1          = The count of the first item  
                //  Etc

                string url = "http://clickcount.example/bradelio/servers/" + this.ClickCountServer + ".php";
                NameValueCollection nvc = new NameValueCollection();

                //Add the MAC address
                nvc.Add("mac", GetMACAddress());

                //Add each item in the dictionary
                int dic_counter = 1;
                foreach (KeyValuePair<string, int> kvp in ClickCountDictionary)
                {
                    try
                    {
                        // Keys and counts are posted as numbered pairs. Two entries give mac, ui1,
                        // v1, ui2 and v2. The counter advances even when an add fails, so the
                        // numbers keep following the dictionary order.
                        string ui_type_var = "ui" + dic_counter.ToString().Trim();
                        string value_var = "v" + dic_counter.ToString().Trim();
                        nvc.Add(ui_type_var, kvp.Key.ToString());
                        nvc.Add(value_var, kvp.Value.ToString());
                    }
                    catch { }
                    dic_counter++;
                }

                using (WebClient client = new WebClient())
                {
                    client.UploadValues(url, "POST", nvc);
                }

            }
            catch { }
        }

        internal void UpdateClickCount(string UIType, string UIPath)
        {
            // Type and path are joined with "::", so each pair has its own counter.
            string key = UIType + "::" + UIPath;

            int existing_count = -1;
            try
            {
                if (ClickCountDictionary.TryGetValue(key, out existing_count))
                {
                    existing_count++;
                    ClickCountDictionary[key] = existing_count;
                }
                else
                {
                    existing_count = -1;
                }
            }
            catch { }

            try
            {
                // -1 marks a key that was not found. A new key starts at 1, and each later call
                // adds 1, so three calls with the same type and path leave 3.
                if (existing_count == -1)
                {
                    ClickCountDictionary.Add(key, 1);
                }
            }
            catch { }
        }

        internal void ExitApplication()
        {
            ReadyToExit = true;
            // Without a host no abort timer runs: one is started to run the close sequence.
            if (AbortTimer == null) StartAbortTimer("0");
        }

        #endregion








        #region "Logging"

        private string GetMACAddress()
        {
            try
            {
                //Generate the MAC address
                return NetworkInterface.GetAllNetworkInterfaces().Where(nic => nic.OperationalStatus == OperationalStatus.Up).Select(nic => nic.GetPhysicalAddress().ToString()).FirstOrDefault().ToString();
            }
            catch { }

            //Return default
            return "";
        }


        private void CreateTempFolder()
        {
            SetTempFolderPath();
            try
            {

                //Make sure the folder exists
                if (Directory.Exists(App.TempFolderPath) == false)
                {
                    try
                    {
                        Directory.CreateDirectory(App.TempFolderPath);
                    }
                    catch { }
                }
                if (Directory.Exists(App.StartupFolderPath) == false)
                {
                    try
                    {
                        Directory.CreateDirectory(App.StartupFolderPath);
                    }
                    catch { }
                }
            }
            catch { }

        }



        private void SetTempFolderPath()
        {
            App.TempFolderPath = "";

            try
            {
                //Get the temporary folder path from the DLL config file
                string config_path = App.RootFolderPath + @"\Settings\bradelio.ui.config.xml";
                if (File.Exists(config_path))
                {
                    XmlDocument xdoc = new XmlDocument();
                    xdoc.Load(config_path);
                    App.TempFolderPath = XmlHelper.GetInnerText(xdoc, "/AppConfig/TempFolderPath");
                    App.TempFolderPath = App.TempFolderPath.Trim();
                }

                //If we didn't get a value from the config file, use LocalApplicationData
                if (App.TempFolderPath == "")
                {
                    App.TempFolderPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
                    App.TempFolderPath = App.TempFolderPath.Trim();
                }
                // Throwing here sends control to the catch, which sets the fixed default paths.
                if (App.TempFolderPath == "") { throw new Exception(); }

                //Add a subfolder for the exe name
                App.TempFolderPath = App.TempFolderPath.Replace("/", "\\");
                App.TempFolderPath = App.TempFolderPath.TrimEnd(Convert.ToChar("\\"));
                App.TempFolderPath += "\\DraleLin\\BRADELIO.UI\\";
                App.StartupFolderPath = App.TempFolderPath + "Startup";
                App.StartupFolderPath += System.IO.Path.DirectorySeparatorChar;

            }
            catch
            {
                //Default: C:\Temp\BRADELIO.UI\
                App.TempFolderPath = "C:\\Temp\\BRADELIO.UI\\";
                App.StartupFolderPath = App.TempFolderPath + "Startup\\";
            }

        }


        internal void CreateStartupLog()
        {
            App.StartupLogPath = App.StartupFolderPath + "Log.Startup.txt";

            try
            {
                //Delete the log file if it already exists (unless started from DLL)... otherwise it will grow forever.
                if (!App.StartedFromDLL)
                {
                    if (File.Exists(App.StartupLogPath))
                    {
                        try
                        {
                            File.Delete(App.StartupLogPath);
                        }
                        catch { }
                    }
                }


                App.StartupLoggingFinished = false;

                App.AppendToStartupLog("======================================================================================\r\n");
                App.AppendToStartupLog(" BradeLio UI\r\n");
                App.AppendToStartupLog("======================================================================================\r\n");
                App.AppendToStartupLog(@"bradelio.ui.exe");
                foreach (string fname in this.Arguments)
                {
                    App.AppendToStartupLog(" " + fname);
                }
                App.AppendToStartupLog("\r\n");
                App.AppendToStartupLog(DateTime.Now.ToString() + "\r\n");
                App.AppendToStartupLog("\r\n");

                //Add General Settings Items
                App.AppendToStartupLog("Started from CAD: [" + App.StartedFromDLL.ToString().Trim() + "]\r\n");
            }
            catch (Exception ex)
            {
                // This is the only place a startup failure is shown to the user. Folder and
                // argument errors before it are silent.
                MessageBox.Show("Unable to create startup log (" + App.StartupLogPath + "):\n\n" + ex.Message);
            }
        }


        #endregion







        /// <summary>
        /// The main entry point for the application
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // Enable visual styles for our Forms.
            System.Windows.Forms.Application.EnableVisualStyles();

            //Process pending messages.
            System.Windows.Forms.Application.DoEvents();

            //Display startup form
            System.Windows.Forms.Application.Run(new ApplicationStartupForm(args));
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ApplicationStartupForm));
            this.SuspendLayout();
            // 
            // ApplicationStartupForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(32, 32);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = new System.Drawing.Point(-1000, -1000);
            this.Name = "ApplicationStartupForm";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.Manual;
            this.Text = "Bradelio UI";
            this.Activated += new System.EventHandler(this.ApplicationStartupForm_Activated);
            this.ResumeLayout(false);
        }
        #endregion

    }
}
