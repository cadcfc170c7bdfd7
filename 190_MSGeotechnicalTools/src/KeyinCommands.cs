using System.Windows.Forms;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;


namespace MSGeotechnicalTools
    {
    /// <summary>
    /// Keyin Commands
    /// </summary>
    internal class KeyinCommands
        {
        /// <summary>
        /// Form Report Of Core Borings
        /// </summary>
        /// <param name="unparsed"></param>
        public static void FormReportOfCoreBorings(string unparsed)
            {



            // Keyin string, where the style name stays in quotes because it contains parentheses.
            string downloadtextstyle = "textstyle active PELTELIN \"(Small)\"";
            Session.Instance.GetActiveDgnModel();
            //enables downloadinng text style
            Utilities.ComApp.CadInputQueue.SendKeyin(downloadtextstyle);
            // Saves the model settings after the keyin so the drawing keeps the small text style
            // that the report's text will use.
            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            ReportOfCoreBorings.CreateReport();
            }
        }
    }
