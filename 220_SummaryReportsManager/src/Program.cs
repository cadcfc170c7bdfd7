using System;
using System.Windows.Forms;
using PELTELIN.CADD.Common;

namespace SummaryReportsManager
{
    /// <summary>
    /// SummaryReportsManager.exe, which Keyins.LaunchSummaryReportsManager starts with the workset root: opens the
    /// manager on the organisation's summary report definitions.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            string worksetRoot = args.Length > 0 ? args[0] : string.Empty;
            string definitionsFile = PELTELINConnect2026Environment.OrganizationDirectoryReg + "PELTELIN\\Asset Manager\\SummaryReportDefinitions.xml";
            Application.EnableVisualStyles();
            Application.Run(new SummaryReportsManagerForm(worksetRoot, definitionsFile));
        }
    }
}
