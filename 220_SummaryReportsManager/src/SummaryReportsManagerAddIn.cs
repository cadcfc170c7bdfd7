/*
 * Starts an external SummaryReportsManager executable from a key-in, passing the workset root as a
 * quoted argument when that configuration variable is defined. The add-in keeps a static reference
 * to itself, set in both the constructor and Run, and subscribes empty reload and unload handlers.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;


namespace SummaryReportsManager
{
    public sealed class Keyins
    {
        public static void LaunchSummaryReportsManager(string unparsed)
        {
            // Stays empty when the variable is undefined, so the executable starts with no
            // arguments.
            string wsRoot = string.Empty;

            if (ConfigurationManager.IsVariableDefined("_USTN_WORKSETROOT"))
            {
                wsRoot = ConfigurationManager.GetVariable("_USTN_WORKSETROOT");
                // A trailing backslash is doubled so it does not escape the closing quote in
                // Windows argument parsing; for example, C:\WS\ becomes "C:\WS\\".
                wsRoot = "\"" + wsRoot + (wsRoot.EndsWith("\\") ? "\\" : string.Empty) + "\"";
            }

            Process summaryReportsManagerProcess = Process.Start(PELTELIN.CADD.Common.PELTELINConnect2026Environment.AppsDirectory + "SummaryReportsManager\\SummaryReportsManager.exe", wsRoot);
        }
    }

    [AddIn(MdlTaskID = "SummaryReportsManager")]
    public class SummaryReportsManagerAddIn : AddIn
    {
        public static SummaryReportsManagerAddIn Addin;

        public SummaryReportsManagerAddIn(IntPtr mdlDesc)
            : base(mdlDesc)
        {
            Addin = this;
        }

        /// <summary>
        /// Returns null until the constructor has run.
        /// </summary>
        internal static SummaryReportsManagerAddIn Instance()
        {
            return Addin;
        }

        protected override int Run(string[] commandLine)
        {
            Addin = this;
            this.ReloadEvent += new AddIn.ReloadEventHandler(ItemInstanceCollector_ReloadEvent);
            this.UnloadedEvent += new AddIn.UnloadedEventHandler(ItemInstanceCollector_UnloadedEvent);

            return 0;
        }

        private void ItemInstanceCollector_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
        {
        }

        private void ItemInstanceCollector_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
        {
        }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
        }
    }
}
