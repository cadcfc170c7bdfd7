using Bentley.DgnPlatformNET;
using PELTELIN.CADD.Common;
using System.IO;

namespace SummaryReportsManagerCE {
  /// <summary>
  /// Holds the key-in entry points for this add-in; each command handler is a static method that
  /// takes the unparsed key-in text.
  /// </summary>
  public sealed class Keyins {

    /// <summary>
    /// Built once when the class is first used, by appending a fixed relative path to the
    /// organization directory value.
    /// </summary>
    internal static string SummaryReportDefinitionsFilePath = PELTELINConnect2026Environment.OrganizationDirectoryReg + "PELTELIN\\Asset Manager\\SummaryReportDefinitions.xml";

    public static void LaunchSummaryReportsManager(string unparsed) {
      // The GetVariable call will error if the variable doesn't exist in the current DgnModel, must check if it is defined first
      string WORKSETROOT = string.Empty;
      string SRMFilePath = string.Empty;
      // When the variable is undefined, the form receives an empty definitions path rather than a
      // combined one.
      if (ConfigurationManager.IsVariableDefined("PELTELIN_ASSETMANAGER"))
      {
        SRMFilePath = Path.Combine(ConfigurationManager.GetVariable("PELTELIN_ASSETMANAGER"), "SummaryReportDefinitions.xml");
      }
      // An undefined workset root is passed on as an empty string; the form gets both values and
      // must handle either being empty.
      if (ConfigurationManager.IsVariableDefined("_USTN_WORKSETROOT"))
      {
        WORKSETROOT = ConfigurationManager.GetVariable("_USTN_WORKSETROOT");
      }
      SummaryReportsManager.SummaryReportsManagerForm SummaryReportsManagerForm = new SummaryReportsManager.SummaryReportsManagerForm(WORKSETROOT, SRMFilePath);
      SummaryReportsManagerForm.ShowDialog();   // Show the form modally
    }
  }
}
