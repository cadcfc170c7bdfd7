using System;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;

namespace App
{
    /// <summary>
    /// Entry type loaded by the host under this task ID; it starts the Linked Data Manager and forwards
    /// model activation events to Application.Dgn.
    /// </summary>
    [AddIn(MdlTaskID = "Peltelin.LDM")]
    public sealed class AddInMain : AddIn, Bentley.Interop.MicroStationDGN.IModelActivateEvents
    {
        private static AddInMain s_addin;

        private static Bentley.Interop.MicroStationDGN.Application microstation;

        private AddInMain(IntPtr mdlDesc) : base(mdlDesc) { s_addin = this; }

        /// <summary>
        /// The COM application is captured before Startup runs, because startup code reaches the host
        /// through ComApp.
        /// </summary>
        protected override int Run(String[] commandLine)
        {
            microstation = Utilities.ComApp;
            this.ReloadEvent += new AddIn.ReloadEventHandler(this.AddInMain_ReloadEvent);
            Application.Startup(GetCommandLineArguments(commandLine));
            microstation.AddModelActivateEventsHandler(this);
            return 0;
        }

        /// <summary>The instance of the AddIn for the current MicroStation session</summary>
        internal static AddIn MyAddIn
        {
            get { return s_addin; }
        }

        /// <summary>A .NET class for interoperation with MicroStation</summary>
        internal static Bentley.Interop.MicroStationDGN.Application ComApp
        {
            get { return microstation; }
        }

        private void AddInMain_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {
            try
            {
                Application.Reload(GetCommandLineArguments(eventArgs.CommandLine));
            }
            catch (Exception ex)
            { Application.ShowException(ex); }
        }

        /// <summary>The load command line's arguments from the third on, joined by single spaces.</summary>
        private string GetCommandLineArguments(string[] commandLine)
        {
            string clArgs = "";
            for (int i = 2; i < commandLine.Length; i++)
                clArgs = clArgs + " " + commandLine[i].Trim();
            return clArgs.Trim();
        }

        public void AfterActivate(Bentley.Interop.MicroStationDGN.ModelReference TheModel)
        { Application.Dgn.AfterActivate(TheModel); }

        public void BeforeActivate(Bentley.Interop.MicroStationDGN.ModelReference TheModel)
        { Application.Dgn.BeforeActivate(TheModel); }
    }
}
