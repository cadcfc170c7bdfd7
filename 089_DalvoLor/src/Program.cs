/*
 * Entry class of the MicroStation add-in. The runtime constructs it with its MDL descriptor, and
 * Run creates the file logger and hooks settings saving. LoadMain, called from the key-in handler,
 * fetches the COM application object and opens the main form. Static fields hold state shared by
 * the other classes: the settings, the conduit chosen for drawing, the COM application and the
 * form.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Resources;
using System.Windows.Forms;
using System.Windows;
using System.Windows.Controls;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using DalvoLor.Properties;

namespace DalvoLor
{
    [AddInAttribute(MdlTaskID = "DalvoLor")]
    public sealed class Program : AddIn
    {
        public static Program App { get; private set; }

        //settings and other global variables.
        public static AppSettings settings = null;
        /// <summary>
        /// Set by DrawConduit_Click and read by PayItemItemTypes; null until a pay item is chosen
        /// for drawing.
        /// </summary>
        public static Conduits conduit = null;
        public static AppLogger log;

        #region "microstation bentley stuff"
        /// <summary>
        /// MicroStation application instance.
        /// </summary>
        public static Bentley.Interop.MicroStationDGN.Application microstation { get; private set; }
        #endregion

        public static MainForm mainform;

        /// <summary>
        /// Any change to a settings property saves the whole settings store.
        /// </summary>
        static void SaveSettings(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            Properties.Settings.Default.Save();
        }
        /// <summary>
        /// Constructor where the MDL ID (as defined in the attribute above) is passed in by the runtime.
        /// </summary>
        /// <param name="mdlDesc"></param>
        public Program(IntPtr mdlDesc) : base(mdlDesc)
        {
            // Instance returns this value, so it is null until the runtime has constructed the
            // add-in.
            App = this;
        }
        public static Program Instance()
        {
            return App;
        }

        /// <summary>
        /// This is the main routine for this .NET AddIn. This routine will be executed after the
        /// Constructor (above) when the MDL wrapper calls RunAddInEntry.
        /// </summary>
        /// <param name="commandLine"></param>
        /// <returns></returns>
        protected override int Run(string[] commandLine)
        {
            try
            {
                // Both names begin with a backslash, so the constructor's checks pass. If they
                // failed, log would stay null and Run would continue.
                log = new AppLogger("\\DalvoLor.Log", "\\Renvoto");
            }
            catch (ArgumentException e)
            {
                Console.WriteLine("LOGGER EXCEPTION DURING RUN: " + e.Message);
            }
            Log(">>PELTELIN CONDUIT ORD STARTED");
            // Removing before adding keeps exactly one subscription if Run executes more than
            // once; removing an absent handler has no effect.
            Properties.Settings.Default.PropertyChanged -= SaveSettings;
            Properties.Settings.Default.PropertyChanged += SaveSettings;
            return 0;
        }

        #region "public app methods"
        public static void InitSettings()
        {
            try
            {
                // The history list is created before LoadSettings, so it exists even if loading
                // adds nothing. An exception is logged and may leave settings only partly set up.
                settings = new AppSettings();
                settings.ConduitPayItemHistory = new List<Conduits>();
                settings.LoadSettings();
            }
            catch (Exception ex)
            {
                LogEx(ex);
            }
        }

        internal void LoadMain()
        {
            // microstation is set only here, so code that uses Program.microstation, such as the
            // panel's warning messages, needs LoadMain to have run.
            microstation = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            Log("   OPEN MAIN FORM");
            // Each call builds and shows a new form and replaces the stored reference.
            mainform = new MainForm();
            mainform.Show();
            Log("   FORM DISPLAY COMPLETE");
        }
        #endregion

        public static DgnModel ActiveDgnModel
        {
            get
            {
                return Session.Instance.GetActiveDgnModel();
            }
        }

        public static DgnFile ActiveDgnFile
        {
            get
            {
                return Session.Instance.GetActiveDgnFile();
            }
        }

        #region"microstation messaging"
        public static void Log(string message)
        {
            MessageGenerator f = new MessageGenerator(new LogMessage());
            f.SendMessageToUser(message);
        }
        public static void LogEx(Exception ex)
        {
            MessageGenerator f = new MessageGenerator(new LogMessage());
            f.SendExceptionToUser(ex);
        }
        #endregion
    }
}
