using Bentley.MstnPlatformNET;
using System;
using System.Resources;
using System.Windows.Forms;

namespace PELTELIN.ORD.CellWebBrowser
{
    /// <summary>
    /// Addin gets loaded first time it gets called by MicroStation.
    /// </summary>
    [AddIn(MdlTaskID = "PELTELIN.ORD.CellWebBrowser")]
    internal sealed class Program : AddIn
    {
        /// <summary>
        /// Set once when MicroStation constructs the add-in and read through Instance by the window
        /// code to attach forms.
        /// </summary>
        static public Program Addin;
        /// <summary>
        /// Constructor for the <see cref="Program"/> class.
        /// </summary>
        /// <param name="mdlDesc">Mdl description structure pointer provided by MicroStation.</param>
        private Program(IntPtr mdlDesc) : base (mdlDesc)
        {
            Addin = this;
        }

        /// <summary>
        /// Run function is equivalent of main() of C++/C program.
        /// Its the first function called once the addin gets the control from MicroStation.
        /// This is only called when addin is loaded first time.
        /// 
        /// Subsequent calls of the addin will be by command defined by user in MicroStation context
        /// or call from another addin.
        /// </summary>
        /// <param name="commandLine">Addin command line parameters.</param>
        /// <returns>Return "Zero" on success</returns>
        protected override int Run(String[] commandLine)
        {
            // Both handlers are empty, so subscribing only keeps hooks in place for reload and
            // unload work.
            this.ReloadEvent += new ReloadEventHandler(CellWebBrowser_ReloadEvent);
            this.UnloadedEvent += new UnloadedEventHandler(CellWebBrowser_UnloadedEvent);
            // Returning zero reports a successful load to MicroStation.
            return 0;
        }

        internal static Program Instance
        {
            get
            {
                return Addin;
            }
        }

        #region Addin Event handlers
        /// <summary>
        /// Addin re-loaded event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        private void CellWebBrowser_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Addin Unloading event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        private void CellWebBrowser_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
        {
        }
        /// <summary>
        /// Custom Unload function.
        /// </summary>
        /// <param name="eventArgs"></param>
        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            // Calling the base keeps the platform's own unloading steps running.
            base.OnUnloading(eventArgs);
        }

        #endregion

        /// <summary>
        /// Gives the add-in access to the page names and other strings in the project's resources.
        /// </summary>
        private static ResourceManager resourceManager
        {
            get
            {
                return CellWebBrowser.Properties.Resources.ResourceManager;
            }
        }
    }
}
