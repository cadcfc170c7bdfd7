/*
 * Runs the ClipPDF add-in inside MicroStation. The host calls the private constructor, which
 * publishes the instance through App, and then calls Run. Run stores the COM application, hooks
 * the reload, unload and new-design-file events, and shows the main dialog. The event handlers
 * then recreate that one dialog or close it.
 */
using System;
using System.Diagnostics;

using Bentley.MicroStation;

using System.Windows.Forms;

namespace ClipPDF
{
    [AddInAttribute(MdlTaskID = "ClipPDF")]
    public class AddInMain : AddIn
    {
        internal static AddInMain App { get; private set; }

        internal Bentley.Interop.MicroStationDGN.Application Context { get; private set; }

        private int ProcessCount
        {
            get
            {
                // Microstation program dosyumun bulunduðu object'in çalýþýp çalýþmadýðýný denetler
                Process[] temp_list = Process.GetProcessesByName("ustation");
                return temp_list.Length;
            }
        }

        internal Process AppProc
        {
            get
            {
                // Indexing [0] throws IndexOutOfRangeException when no process named ustation is
                // running. When several are running, the first one in the returned array is used.
                return Process.GetProcessesByName("ustation")[0];
            }
        }

        private AddInMain(IntPtr mdlDescriptor)
            : base(mdlDescriptor)
        {
            App = this;
        }

        public MainForm mainDlg;

        protected override int Run(string[] commandLine)
        {
            Context = Bentley.MicroStation.InteropServices.Utilities.ComApp;

            base.ReloadEvent += AddInMain_ReloadEvent;
            base.UnloadedEvent += AddInMain_UnloadedEvent;
            base.NewDesignFileEvent += AddInMain_NewDesignFile;

            mainDlg = new MainForm();
            mainDlg.Show();

            return 0;
        }

        private void AddInMain_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
        {
            // A closed modeless form reports Visible as false, so a reload after the dialog was
            // closed builds and shows a fresh MainForm.
            if (!mainDlg.Visible)
            {
                mainDlg = new MainForm();
                mainDlg.Show();
            }
        }

        protected void AddInMain_NewDesignFile(AddIn sender, AddIn.NewDesignFileEventArgs
        eventArgs)
        {
            // NewDesignFile occurs each time the user creates or opens a new design file.
        }

        protected void AddInMain_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
        {

            // Unloading the add-in closes its dialog; the host process keeps running.
            if (mainDlg != null && !mainDlg.IsDisposed)
            {
                mainDlg.Close();
            }
        }
    }
}
