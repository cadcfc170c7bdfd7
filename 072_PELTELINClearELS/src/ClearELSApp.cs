/*
 * MicroStation add-in entry point. The host constructs it with an MDL descriptor, and the
 * constructor stores the instance in App. Run then takes the COM application into Context,
 * subscribes to the reload, unloading and new-design-file events, and creates the static log. The
 * other classes write to that log, and it stays null until Run has executed. Keyins are routed
 * through the key-in tree XML named in the AddIn attribute.
 */
using System;
using Bentley.MicroStation;
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation.InteropServices;

namespace PELTELIN.ClearELS
{
    [AddInAttribute(MdlTaskID = "PELTELIN.ClearELS", KeyinTree = "PELTELIN.ClearELS.Commands.xml")]
    internal class ClearELSApp : AddIn
    {
        // Static Properties
        public static AppLogger log = null;

        #region AddIn Access Properties

        /// <summary>
        /// Set in the constructor, so it refers to the instance the host created.
        /// </summary>
        internal static ClearELSApp App { get; private set; }

        internal Application Context { get; private set; }

        #endregion AddIn Access Properties

        #region AddIn Entry Properties

        private ClearELSApp(IntPtr mdlDescriptor) : base(mdlDescriptor)
        {
            App = this;
        }

        protected override int Run(string[] commandLine)
        {
            Context = Utilities.ComApp;

            ////////////////////////////////////////////////////////////
            //
            // Adds The Event Handling Delegates
            //
            ////////////////////////////////////////////////////////////
            this.ReloadEvent += new ReloadEventHandler(ClearELSApp_ReloadEvent);
            this.UnloadingEvent += new UnloadingEventHandler(ClearELSApp_UnloadingEvent);
            this.NewDesignFileEvent += new NewDesignFileEventHandler(ClearELSApp_NewDesignFile);


            log = new AppLogger("**** CLEAR EMBEDDED LINE STYLES LOGGER. ****");


            return 0;
        }


        #endregion AddIn Entry Properties
        #region AddIn Events

        private void ClearELSApp_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {
        }

        protected void ClearELSApp_NewDesignFile(AddIn sender, NewDesignFileEventArgs eventArgs)
        {
        }

        protected void ClearELSApp_UnloadingEvent(AddIn sender, UnloadingEventArgs eventArgs)
        {
            // The handler unsubscribes itself before passing the event to the base OnUnloading, so
            // it runs at most once per subscription.
            this.UnloadingEvent -= new UnloadingEventHandler(ClearELSApp_UnloadingEvent);
            OnUnloading(eventArgs);
        }

        #endregion AddIn Events

    }
}
