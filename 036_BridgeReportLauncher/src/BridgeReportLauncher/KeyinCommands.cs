/*
 * Redirects MicroStation report output and reports the add-in version. Launch points the
 * MS_REPORT_OUTPUT configuration variable at a folder under the workset root. It then sends a
 * "reports export" keyin for the named report through the COM input queue and sets the variable to
 * $(_DGNDIR) again. Version shows the executing assembly's version in a message box.
 */
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using System;
using System.IO;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Bentley.DgnPlatformNET;

namespace BridgeReportLauncher
{
    class KeyinCommands
    {
        [DllImport("ustation.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.Auto)]
        static extern long msMacro_expandMacroExpression(string expansion, string expression, bool immediate, bool fmtExpansion);

        public static void Launch(string reportName)
        {
            try
            {
                string currentWorksetName = string.Empty;
                string orgOutputDir = "$(_DGNDIR)";
                string OutputPath = string.Empty;
                string OrgReportOutput;

                if (ConfigurationManager.IsVariableDefined("_USTN_WORKSETROOT"))
                {
                    // No separator is added before "Calculations", so the workset root value must
                    // end with a path separator; for example, "C:\WS\" gives "C:\WS\Calculations".
                    OutputPath = ConfigurationManager.GetVariable("_USTN_WORKSETROOT") + @"Calculations"; // User workset folder
                    // The Structures subfolder is only added when Calculations already exists.
                    // Otherwise OutputPath stays at Calculations, or empty when the workset root
                    // variable is undefined.
                    if (Directory.Exists(OutputPath))
                    {
                        try
                        {
                            Directory.CreateDirectory(OutputPath + @"\Structures");
                            // OutputPath is extended only after CreateDirectory succeeds. If
                            // creation fails, output falls back to the Calculations folder.
                            OutputPath = OutputPath + @"\Structures";
                        }
                        catch (Exception ex)
                        {
                            System.Windows.Forms.MessageBox.Show("Unable to create folder: " + OutputPath + "\\Structures" + "\r\n" + ex.Message);
                        }
                    }
                }

                OrgReportOutput = ConfigurationManager.GetVariable("MS_REPORT_OUTPUT");

                // The variable is defined before the keyin is queued so that the export writes to
                // the chosen folder.
                ConfigurationManager.DefineVariable("MS_REPORT_OUTPUT", OutputPath);
                Utilities.ComApp.CadInputQueue.SendCommand("reports export \"" + reportName + "\"", false);
                ConfigurationManager.DefineVariable("MS_REPORT_OUTPUT", "$(_DGNDIR)");                
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Error running RAW Structures Quantity Report \r\n" + ex.Message);
            }
        }

        /// <summary>
        /// The unparsed keyin argument is not read.
        /// </summary>
        public static void Version(string unparsed)
        {
            string version;
            System.Reflection.Assembly myAssembly = System.Reflection.Assembly.GetExecutingAssembly();
            version = Convert.ToString(myAssembly.GetName().Version);

            System.Windows.Forms.MessageBox.Show("Version: " + version);
        }
    }
}
