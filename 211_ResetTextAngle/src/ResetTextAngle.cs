using System;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;

namespace ResetTextAngle
{
    /// <summary>
    ///  MicroStation .NET AddIn entry point.
    /// </summary>
    [AddIn(MdlTaskID = "ResetTextAngle")]
    sealed class ResetTextAngle : AddIn
    {
        internal static ResetTextAngle MicroStationAddin { get; private set; }

        #region Constructor(s)
        /// <summary>
        /// The host constructs the add-in; storing it here gives key-in handlers a way to reach the
        /// loaded instance.
        /// </summary>
        private ResetTextAngle(IntPtr mdlDesc) : base(mdlDesc)
        {
            MicroStationAddin = this;
        }
        #endregion

        /// <summary>
        /// The main entry point for addin, called from MDL when we startup
        /// </summary>
        /// <param name="commandLine">Anything on the command line is passed in as an array of strings</param>
        protected override int Run(String[] commandLine)
        {
            // Handlers are attached on startup; returning zero reports a successful start.
            ReloadEvent += ConnectProjectTemplate_ReloadEvent;
            UnloadedEvent += ConnectProjectTemplate_UnloadedEvent;

            return 0;
        }

        private void ConnectProjectTemplate_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {
        }

        private void ConnectProjectTemplate_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
        {
        }

        #region Internal Static Methods/Functions
        /// <summary>
        /// Returns null until the constructor has run.
        /// </summary>
        internal static ResetTextAngle Instance()
        {
            return MicroStationAddin;
        }
        #endregion

        #region Non-Static Methods/Functions
        internal void StartTool()
        {

            ResetTextAngleTool.InstallNewInstance();
        }


        #endregion

        protected override void OnUnloading(AddIn.UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
        }
    }
}
