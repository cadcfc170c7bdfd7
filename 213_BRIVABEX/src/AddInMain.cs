/*
 * Entry point of a MicroStation add-in. Run and the reload handler both store the command line and
 * start a short timer. The first tick parses the messaging handle and the init flag from the third
 * argument, fills in the assembly paths on a new Application and calls its Startup. If any step of
 * that load fails, the add-in either quits MicroStation, when it was started as an init app, or
 * keys in an unload of itself. The instance and the COM application are kept in static fields so
 * other code can reach them through MyAddin and ComApp.
 */
using System;
using BentleyApp = Bentley.MicroStation;
using BentleyComApi = Bentley.Interop.MicroStationDGN;
using InteropServices = Bentley.MicroStation.InteropServices;
using System.Windows.Forms;
using System.IO;

namespace BRIVABEX
{
    [BentleyApp.AddInAttribute(MdlTaskID = "SheetInfo.net", KeyinTree = "")]
    internal sealed class AddInMain : BentleyApp.AddIn
    {
        /// <summary>
        /// Set in AppLoad when the second comma-separated parameter is anything but "0"; it decides
        /// whether a failed load quits the host or only unloads the add-in.
        /// </summary>
        internal bool RunningAsInitApp = false;
        internal bool UnloadAllowed = false;
        internal IntPtr MessagingHandle = (System.IntPtr)0;

        private static AddInMain s_addin;
        private static BentleyComApi.Application s_comApp = null;

        private Application App;

        private String[] AppCommandLine;
        private String[] AppParameters;

        private Timer AppLoadTimer;

        private AddInMain(IntPtr mdlDesc)
            : base(mdlDesc)
        {
            // Each construction replaces the static instance that MyAddin returns.
            s_addin = this;
        }

        protected override int Run(string[] commandLine)
        {
            s_comApp = InteropServices.Utilities.ComApp;

            this.ReloadEvent += new ReloadEventHandler(AddInMain_ReloadEvent);

            AppCommandLine = commandLine;
            StartAppLoadTimer();
            
            return 0;
        }

        internal static BentleyApp.AddIn MyAddin
        {
            get { return s_addin; }
        }

        internal static BentleyComApi.Application ComApp
        {
            get { return s_comApp; }
        }

        private void AddInMain_ReloadEvent(BentleyApp.AddIn sender, BentleyApp.AddIn.ReloadEventArgs eventArgs)
        {   // AddIn InitApp function called due to MDL LOAD command
            AppCommandLine = eventArgs.CommandLine;
            StartAppLoadTimer();
        }

        protected override void OnUnloading(BentleyApp.AddIn.UnloadingEventArgs eventArgs)
        {
            if (UnloadAllowed)
            {
                eventArgs.ResponseCode = BentleyApp.AddIn.UnloadingEventArgs.Response.Cancel;
            }

            base.OnUnloading(eventArgs);
        }

        private void StartAppLoadTimer()
        {   // need to setup a timer to allow first COM API access otherwise MicroStation will hang!
            AppLoadTimer = new Timer();
            // The handler stops the timer on its first tick, so AppLoad runs once per Run or
            // reload.
            AppLoadTimer.Interval = 50;
            AppLoadTimer.Tick += new EventHandler(AppLoadTimer_Tick);
            AppLoadTimer.Start();
        }

        private void AppLoadTimer_Tick(Object sender, System.EventArgs e)
        {   // timer tick = do AppLoad and stop timer
            AppLoadTimer.Stop();
            AppLoad();
        }

        private void AppLoad()
        {
            try
            {
                // Argument 2 of the command line holds "handle,flag", e.g. "12345,1" gives handle
                // 12345 and RunningAsInitApp true. Fewer arguments, a missing comma or a
                // non-numeric handle throw and end in the catch below.
                AppParameters = AppCommandLine[2].Split(',');
                if (AppParameters[1] != "0")
                {
                    RunningAsInitApp = true;
                }
                MessagingHandle = (System.IntPtr)long.Parse(AppParameters[0]);

                if (MessagingHandle == (System.IntPtr)0)
                {   // halt load, something wrong
                    throw new Exception();
                }

                App = new Application();
                App.AddIn = this;                

                Helpers.AssemblyHelper asm_helper = new Helpers.AssemblyHelper();
                App.AssemblyLocation = asm_helper.GetAssembly().Location;

                // strip out the filename portion to get the folder containing the assembly
                System.IO.FileInfo lo_fi = new System.IO.FileInfo(App.AssemblyLocation);
                App.AssemblyFolderPath = lo_fi.DirectoryName;

                App.AssemblyFolderPath = App.AssemblyFolderPath.Trim();
                // Normalises the folder to backslashes with one trailing backslash, so "C:/apps/x"
                // becomes "C:\apps\x\"; an empty folder stays empty.
                App.AssemblyFolderPath = App.AssemblyFolderPath.Replace("/", @"\");

                if (App.AssemblyFolderPath != "" && !App.AssemblyFolderPath.EndsWith(@"\"))
                {
                    App.AssemblyFolderPath = App.AssemblyFolderPath + @"\";
                }

                App.Startup();
            }
            catch
            {
                try
                {
                    if (RunningAsInitApp)
                    {
                        // RunningAsInitApp is still false here if parsing failed before the flag
                        // was read, and then the unload keyin is used instead.
                        ComApp.Quit();
                    }
                    else
                    {
                        ComApp.CadInputQueue.SendKeyin(@"MDL UNLOAD SHEETINFO");
                    }
                }
                catch
                {
                }
            }
        }
    }
}
