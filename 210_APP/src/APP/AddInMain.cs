/*
 * Loads the MicroStation add-in and starts the application a moment after loading, using a 50 ms
 * WinForms timer that is also restarted on every reload. When the timer fires, AppLoad splits the
 * third command-line argument on commas: the first field is a messaging handle and the second an
 * init-app flag. It then creates Application, gives it this add-in and the assembly's folder path,
 * and calls Startup. Any failure shows the exception message and asks the application to unload.
 */
namespace APP
{
    using System;
    using System.IO;
    using System.Windows.Forms;
    using Bentley.MicroStation;
    using Bentley.MicroStation.InteropServices;

    [AddIn(MdlTaskID = "RefTools.net", KeyinTree = "")]
    internal sealed class AddInMain : Bentley.MicroStation.AddIn
    {
        /// <summary>
        /// When true, OnUnloading answers with ExitImmediately instead of leaving the response to
        /// the base class.
        /// </summary>
        internal bool UnloadAllowed = false;
        /// <summary>
        /// Set to true in AppLoad when the second command-line parameter is anything other than
        /// "0".
        /// </summary>
        internal bool RunningAsInitApp = false;
        /// <summary>
        /// Parsed from the first command-line parameter as a long; a zero value aborts AppLoad.
        /// </summary>
        internal IntPtr MessagingHandle = IntPtr.Zero;

        private static AddInMain s_addin = null;
        private static Bentley.Interop.MicroStationDGN.Application s_comApp;


        private Application App = null;
        private string[] AppCommandLine = null;
        private string[] AppParameters = null;
        private Timer AppLoadTimer = null;

        private AddInMain(IntPtr mdlDesc) : base(mdlDesc)
        {
            s_addin = this;
        }

        /// <summary>
        /// Returns 0 before the application is loaded, because the real startup happens later on
        /// the timer tick.
        /// </summary>
        protected override int Run(string[] commandLine)
        {
            s_comApp = Utilities.ComApp;
            this.ReloadEvent += new ReloadEventHandler(AddInMain_ReloadEvent);

            this.AppCommandLine = commandLine;
            this.StartAppLoadTimer();

            return 0;
        }

        internal static Bentley.MicroStation.AddIn MyAddin
        {
            get
            {
                return s_addin;
            }
        }

        internal static Bentley.Interop.MicroStationDGN.Application ComApp
        {
            get
            {
                return s_comApp;
            }
        }

        private void AddInMain_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {
            this.AppCommandLine = eventArgs.CommandLine;
            this.StartAppLoadTimer();
        }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            if (this.UnloadAllowed)
            {
                eventArgs.ResponseCode = UnloadingEventArgs.Response.ExitImmediately;
            }
            base.OnUnloading(eventArgs);
        }

        /// <summary>
        /// WinForms timer ticks are delivered through the UI message loop, so AppLoad runs after
        /// Run or the reload handler has returned.
        /// </summary>
        private void StartAppLoadTimer()
        {
            this.AppLoadTimer = new Timer();
            this.AppLoadTimer.Interval = 50;
            this.AppLoadTimer.Tick += new EventHandler(AppLoadTimer_Tick);
            this.AppLoadTimer.Start();
        }

        private void AppLoadTimer_Tick(object sender, EventArgs e)
        {
            // Stopping first makes the one-shot tick run AppLoad only once.
            this.AppLoadTimer.Stop();
            this.AppLoad();
        }

        private void AppLoad()
        {
            try
            {
                // For example, a third argument of "12345,1" gives handle 12345 and
                // RunningAsInitApp true. With fewer than three arguments or two fields, an index
                // exception goes to the catch below.
                AppParameters = this.AppCommandLine[2].Split(',');
                
                if (this.AppParameters[1] != "0")
                    this.RunningAsInitApp = true;

                this.MessagingHandle = new IntPtr(long.Parse(this.AppParameters[0]));
                if (this.MessagingHandle == IntPtr.Zero)
                    throw new Exception();

                this.App = new Application();
                this.App.AddIn = this;

                BRIVABEX.Helpers.AssemblyHelper ass = new BRIVABEX.Helpers.AssemblyHelper();

                this.App.AssemblyLocation = ass.GetAssembly().Location;
                FileInfo fi = new FileInfo(this.App.AssemblyLocation);
                this.App.AssemblyFolderPath = fi.DirectoryName;
                // Normalises the folder so later code can append file names, for example
                // "C:/Tools/App" becomes "C:\Tools\App\".
                this.App.AssemblyFolderPath = this.App.AssemblyFolderPath.Trim() ;
                this.App.AssemblyFolderPath = this.App.AssemblyFolderPath.Replace("/", @"\");
                if (this.App.AssemblyFolderPath != "" && !this.App.AssemblyFolderPath.EndsWith(@"\"))
                    this.App.AssemblyFolderPath += @"\";

                this.App.Startup();
            }
            catch (Exception ex)
            {
                // If the failure happens before Application is created, App is null and
                // UnloadMdlApp throws, which this inner catch swallows.
                try
                {
                    MessageBox.Show(ex.Message);

                    this.App.UnloadMdlApp();
                }
                catch { }
            }
        }

    }
}
