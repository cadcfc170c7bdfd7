/*
 * Entry point of the KeyMapPdf MicroStation add-in. Run initializes KeyMapConfig and the section
 * of MapConfig, subscribes to the reload and new-design-file events and shows the main form; the
 * event handlers later refresh or recreate that form and clear its transient clip square. The
 * static App field holds the instance set in the constructor and is exposed through MyAddIn.
 */
using System;
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation;


namespace KeyMapPdf
{
    [AddInAttribute(MdlTaskID = "KeyMapPdf")]
    internal sealed class AddInMain : AddIn
    {
        public MainForm mainDlg;

        private static AddInMain App;
        private AddInMain(System.IntPtr mdlDescriptor)
            : base(mdlDescriptor)
        {
            App = this;
        }

        protected override int Run(String[] commandLine)
        {
            KeyMapConfig.Initialize();
            MapConfig.Section.Initialize();

            ReloadEvent += new Bentley.MicroStation.AddIn.ReloadEventHandler(AddInMain_ReloadEvent);
            NewDesignFileEvent += new Bentley.MicroStation.AddIn.NewDesignFileEventHandler(AddInMain_NewDesignFileEvent);

            mainDlg = new MainForm();
            mainDlg.Show();
            return 0;
        }

        internal static AddIn MyAddIn
        {
            get { return App; }
        }

        /// <summary>
        /// On reload, a hidden form has its transient clip square cleared and is replaced by a new,
        /// shown form; a visible form is kept as it is.
        /// </summary>
        void AddInMain_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
        {
            if (!mainDlg.Visible)
            {
                mainDlg.clipSquare.ResetTransient();
                mainDlg = new MainForm();
                mainDlg.Show();
            }
        }

        /// <summary>
        /// Opening another design file clears the transient clip square and, if the form is
        /// showing, puts the new file's full path into its file box.
        /// </summary>
        void AddInMain_NewDesignFileEvent(AddIn sender, AddIn.NewDesignFileEventArgs eventArgs)
        {
            if (mainDlg == null)
            {
                return;
            }
            mainDlg.clipSquare.ResetTransient();
            if (mainDlg.Visible)
            {
                mainDlg.txtDGNFile.Text = mainDlg.MSAPP.ActiveDesignFile.FullName;
            }
        }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            mainDlg.clipSquare.ResetTransient();
            base.OnUnloading(eventArgs);
        }
    }

}
