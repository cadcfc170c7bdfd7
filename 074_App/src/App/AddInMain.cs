/*
 * Provides the MicroStation add-in entry point. Run stores the COM application object, wires up
 * reload handling, passes the trimmed tail of the command line to Application.Startup, and then
 * subscribes this instance to model-activation events. On a reload, the same kind of argument
 * string goes to Application.Reload. The two activation callbacks forward to Application.Dgn,
 * which Startup creates. Static accessors give the rest of the code the single add-in instance and
 * the COM application.
 */
using System;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;

namespace App
{
    [AddIn(MdlTaskID = "Peltelin.Features")]
    public sealed class AddInMain : AddIn, Bentley.Interop.MicroStationDGN.IModelActivateEvents
    {
        private static AddInMain s_addin;

        public static Bentley.Interop.MicroStationDGN.Application microstation { get; private set; }

        /// <summary>
        /// Stores the instance so MyAddIn can return it; Application.Startup reads its
        /// ApplicationType.
        /// </summary>
        private AddInMain(IntPtr mdlDesc) : base(mdlDesc) { s_addin = this; }   //constructor

        protected override int Run(String[] commandLine)
        {
            // Must be set before Startup, which reads configuration variables and the active
            // design file through ComApp.
            microstation = Utilities.ComApp;
            this.ReloadEvent += new AddIn.ReloadEventHandler(this.AddInMain_ReloadEvent);
            string cl = GetCommandLineArguments(commandLine);
            Application.Startup(cl);
            // Subscribed only after Startup has created Application.Dgn, which both activation
            // callbacks use.
            microstation.AddModelActivateEventsHandler(this);
            return 0;
        }


        /// <summary>
        /// The instance of the AddIn for the current MicroStation session
        /// </summary>
        internal static AddIn MyAddIn
        {
            get { return s_addin; }
        }
        /// <summary>
        /// A .NET class for interoperation with MicroStation
        /// </summary>
        internal static Bentley.Interop.MicroStationDGN.Application ComApp
        {
            get { return microstation; }
        }

        private void AddInMain_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {
            try
            {
                string cl = GetCommandLineArguments(eventArgs.CommandLine);
                Application.Reload(cl);
            }
            catch (Exception ex)
            { Application.ShowException(ex); }
        }

        protected override void OnUnloading(AddIn.UnloadingEventArgs eventArgs)
        { base.OnUnloading(eventArgs); }

        /// <summary>
        /// Skips the first two entries, joins the rest with single spaces and trims the result. For
        /// example, {x, y, " DIALOG "} gives DIALOG, and two or fewer entries give an empty string.
        /// </summary>
        private string GetCommandLineArguments(string[] commandLine)
        {
            string clArgs = "";
            try
            {
                if (commandLine.Length > 2)
                {
                    try { clArgs = commandLine[2].Trim(); }
                    catch { }
                    if (commandLine.Length > 3)
                    {
                        for (int i = 3; i < commandLine.Length; i++)
                        {
                            try { clArgs = clArgs + " " + commandLine[i].Trim(); }
                            catch { }
                        }
                    }
                }
            }
            catch { }
            clArgs = clArgs.Trim();
            return clArgs;
        }

        public static Bentley.DgnPlatformNET.DgnModel ActiveDgnModel
        { get { return Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel(); } }

        public static Bentley.DgnPlatformNET.DgnFile ActiveDgnFile
        { get { return Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile(); } }

        public void AfterActivate(Bentley.Interop.MicroStationDGN.ModelReference TheModel)
        { Application.Dgn.AfterActivate(TheModel); }

        public void BeforeActivate(Bentley.Interop.MicroStationDGN.ModelReference TheModel)
        { Application.Dgn.BeforeActivate(TheModel); }

    }

}
