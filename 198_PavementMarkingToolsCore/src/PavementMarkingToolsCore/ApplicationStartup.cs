/*
 * AutoCAD extension entry point. Initialize sets up logging, copies the log file path into
 * settings, then creates the shared FDOTPMT object and settings before any command runs. The
 * PavementMarkingTool command and LoadMainPavementMarkingToolWithPayItem both open the main form,
 * passing null or the given pay item.
 */
using System.Windows;

using Autodesk.AutoCAD.Runtime;
using Common.Forms;
using cApp =Autodesk.AutoCAD.ApplicationServices.Core.Application;


namespace PavementMarkingToolsCore
{
    public class ApplicationStartup : IExtensionApplication
    {
        public void Initialize()
        {
            Common.LogUtility.Initialize("\\FDOTPMTCORE.Log", "\\Renvoto");
            // LogUtility.LogFile is read after Initialize, so the settings get the path it
            // resolved.
            PavementMarkingToolsCore.Properties.Settings.Default.userLogFileName = Common.LogUtility.LogFile; 

            Program.fdotpmt = new FDOTPMT();
            Program.InitSettings();          
        }

        public void Terminate()
        {
        }

        [CommandMethod("PavementMarkingTool")]
        public void LoadMainPavementMarkingTool()
        {
            Common.LogUtility.Log("PELTELIN PAVEMENT MARKING TOOL STARTED");

            // Removing the handler before adding it keeps exactly one SaveSettings subscription,
            // however often the command runs.
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;

            FormLoader.MainUserForm(null);
        }

        public void LoadMainPavementMarkingToolWithPayItem(string payitem)
        {
            Common.LogUtility.Log("PELTELIN PAVEMENT MARKING TOOL WITH PAYITEM STARTED");

            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;

            FormLoader.MainUserForm(payitem);
        }

        [CommandMethod("TestOpenPBG")]
        public void TestOpenPBG()
        {
        }
    }
}
