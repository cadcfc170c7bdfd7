/*
 * Entry point of the MicroStation add-in. It keeps static references to the add-in instance, the
 * COM application object and a single main form, along with the shared Tolerance and XSList_Source
 * settings. The constructor and Run both record the instance and the COM application, and Run also
 * attaches the reload and unload handlers. The form is created only when InstantiateForm is
 * called, so MainForm stays null until then and after a failed creation.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Reflection;

using Bentley.MicroStation;
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation.InteropServices;

namespace Bentley.SyncXS
{
    [AddIn(MdlTaskID = "SyncXS", KeyinTree = "Bentley.SyncXS.commands.xml")]
    public class SyncXSAddIn : AddIn
    {
        private SyncXSAddIn(IntPtr mdlDesc)
          : base(mdlDesc)
        {
            s_addin = this;
            s_comApp = Utilities.ComApp;
            s_Form = null;
        }

        public static bool InstantiateForm()
        {
            try
            {
                s_Form = new SyncXSForm();
                
                return true;
            }
            catch (Exception e)
            {
                // On any constructor exception the field is reset and the user is told, so callers
                // get false and never keep a half-built form.
                s_Form = null;
                MessageBox.Show("Error Initializing SyncXS Addin: " + e.Message, "Initialize SyncXS", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }

        protected override int Run(string[] commandLine)
        {
            s_addin = this;
            s_comApp = Utilities.ComApp;

            //// Initialize or call Addin exit as required.
            this.ReloadEvent += new AddIn.ReloadEventHandler(SyncXS_ReloadEvent);
            this.UnloadedEvent += new AddIn.UnloadedEventHandler(SyncXS_UnloadedEvent);

            return 0;
        }

        static internal SyncXSAddIn MyAddin
        {
            get
            {
                return s_addin;
            }
        }

        static internal Bentley.Interop.MicroStationDGN.Application ComApp
        {
            get
            {
                return s_comApp;
            }
        }

        static internal SyncXSForm MainForm
        {
            get { return s_Form; }
        }
        
        static private SyncXSAddIn s_addin = null;
        static private Bentley.Interop.MicroStationDGN.Application s_comApp = null;
        static private SyncXSForm s_Form = null;

        static public double Tolerance = 0.01;
        static public CrossSections XSList_Source = new CrossSections();

        private void SyncXS_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
        {
        }

        private void SyncXS_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
        {
        }

        /// <summary>
        /// use for searching addins
        /// </summary>
        /// <returns></returns>
        public static string GetAppPath()
        {
            string appPath = "";
            AssemblyName thisAssemblyName = Assembly.GetExecutingAssembly().GetName();
            if (thisAssemblyName.CodeBase.Substring(9, 1) == @":")
            {
                appPath = thisAssemblyName.CodeBase.Substring(8);
            }
            else
            {
                appPath = thisAssemblyName.CodeBase.Substring(5);
            }
            // Strips the file name, leaving the folder that holds the assembly.
            appPath = Path.GetDirectoryName(appPath);
            return appPath;
        }
    }
}
