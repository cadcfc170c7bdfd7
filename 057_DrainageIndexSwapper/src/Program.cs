/*
 * Registers the add-in with MicroStation under the DrainageIndexSwapper task and keyin table. It
 * keeps the add-in instance and the host's COM application object in static fields for the rest of
 * the add-in.
 */
using Bentley.MicroStation;
using System;

namespace DrainageIndexSwapper
{
    [AddIn(MdlTaskID = "DrainageIndexSwapper",
        KeyinTree = "DrainageIndexSwapper.Commands.xml")]
    internal sealed class Program : AddIn
    {

        #region Fields
        public static Program MSAddin = null;
        public static Bentley.Interop.MicroStationDGN.Application MSApp = null;

        #endregion

        #region Constructor
        /// <summary>
        /// MicroStation creates the instance, and storing it here makes it reachable through Addin.
        /// </summary>
        private Program(IntPtr mdlDesc) : base(mdlDesc)
        {
            MSAddin = this;
        }
        #endregion

        #region Operations
        protected override int Run(string[] commandLine)
        {
            // ComApp stays null until Run has stored the COM application here, and KeyinCommands
            // reads it for each file it opens, saves or closes.
            MSApp = Bentley.MicroStation.InteropServices.Utilities.ComApp;

            // Subscribe to Reload event
            this.ReloadEvent += new Bentley.MicroStation.AddIn.ReloadEventHandler(
                this.DrainageIndexSwapper_ReloadEvent);
            // Subscribe to Unloaded event
            this.UnloadedEvent += new Bentley.MicroStation.AddIn.UnloadedEventHandler(
                this.DrainageIndexSwapper_UnloadedEvent);

            return 0;
        }
        #endregion

        #region Public Members

        internal static Program Addin
        {
            get
            {
                return MSAddin;
            }
        }

        internal static Bentley.Interop.MicroStationDGN.Application ComApp
        {
            get
            {
                return MSApp;
            }
        }

        #endregion

        #region Private Members

        /// <summary>
        /// Handler for Reload event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        private void DrainageIndexSwapper_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {
            // Both handlers only return, so reload and unload do no cleanup here.
            return;
        }
        /// <summary>
        /// Handler for Unloaded event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        private void DrainageIndexSwapper_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
        {
            return;
        }
        #endregion
        /// <summary>
        /// Passes unloading straight to the base class with no extra work.
        /// </summary>
        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
        }
    }

}
