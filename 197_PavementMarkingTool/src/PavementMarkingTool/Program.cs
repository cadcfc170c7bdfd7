/*
 * Hosts the MicroStation add-in and the static state shared across the tool: the add-in instance,
 * the COM application, settings, the main window and the stripe values. The constructor defines
 * the PMTLabel item type in the active file. Run starts logging and hooks both settings saving and
 * a master-file-open handler. LoadMain, reached through a key-in, sets the COM handle, then the
 * settings, then the main window. The handler refreshes the pay item item types each time a master
 * file opens.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Common;
using Common.AECObjects;
using System;
using System.Collections.Generic;
using System.Windows;
using ustation = Bentley.Interop.MicroStationDGN.Application;

namespace PavementMarkingTool
{
    [AddIn(MdlTaskID = "PavementMarkingTool")]
    public sealed class Program : AddIn
    {
        internal static FDOTPMT fdotpmt;
        public static MainForm mainform;         
        
        /// <summary>
        /// Created by InitSettings during LoadMain and null until then; MainForm's closing handler
        /// uses it.
        /// </summary>
        public static AppSettings settings;

        //keep the stripe tool values in static variables
        public static PavementMarking iStripe;
        /// <summary>
        /// These static fields keep their values as long as the add-in stays loaded, across any
        /// number of MainForm instances.
        /// </summary>
        public static List<PavementMarking> iStripes;

        public static List<PavementMarking> StripingControlList0;
        public static List<PavementMarking> StripingControlList1;
        public static List<PavementMarking> StripingControlList2;
        public static List<PavementMarking> StripingControlList3;
        public static List<PavementMarking> StripingControlList4;
        public static List<PavementMarking> StripingControlList5;

        public static PavementMarking oStripe;

        //temp variables
        public static PavementMarking Stripe00;
        public static PavementMarking Stripe01;
        public static PavementMarking Stripe02;
        public static PavementMarking Stripe03;
        public static PavementMarking Stripe04;
        public static PavementMarking Stripe05;

        /// <summary>
        /// Data Base from Renvoto cif file. Holds EC data to associate a payitem with AEC adhoc data
        /// </summary>
        public static AECMergeDatabase aecdb
        {
            get { return Common.PayItemDBUtility.aecdb; }
            set { Common.PayItemDBUtility.aecdb = value; }
        }

        public static GuiMode guimode { get; set; }
        
        public enum GuiMode
        {
            stripes,
            separation,
            diverge,
            ecp
        }

        public const string
        SideStripe00 = "stripe00",
        SideStripe01 = "stripe01",
        SideStripe02 = "stripe02",
        SideStripe03 = "stripe03",
        SideStripe04 = "stripe04",
        SideStripe05 = "stripe05",

        
        SideStripeInside = "inside",
        SideStripeOutside = "outside";

        public const string
             JustificationCenter = "Center",
             JustificationInside = "Inside",
             JustificationOutside = "Outside",

             StripingMethodAlignment = "Alignment",
             StripingMethodElementPoints = "Element Points",
             StripingMethodDynamicPlacement = "Dynamic Placement",
             StripingMethodFreeformLine = "Freeform Line",
             StripingMethodFreeformArc = "Freeform Arc",
             StripingMethodDrawPerpendicular = "Draw Perpendicular";

        /// <summary>
        /// Clears the six temporary stripe slots and leaves the lists and the other stripe fields
        /// unchanged.
        /// </summary>
        public static void InitializeStripes()
        {
            Stripe00 = null;
            Stripe01 = null;
            Stripe02 = null;
            Stripe03 = null;
            Stripe04 = null;
            Stripe05 = null;
        }

        /// <summary>
        /// App is set first so that the static helpers work from this point on. CreateItemType then
        /// runs against whichever file is active at load and does nothing if PMTLabel already
        /// exists there.
        /// </summary>
        public Program(IntPtr mdlDesc) : base(mdlDesc)
        {
            App = this;

            //only have PMT data in itemtype property list
            new LabelItemType().CreateItemType();
        }

        protected override int Run(String[] commandLine)
        {

            // Only an ArgumentException from logger setup is caught, and it is written to the
            // console; Log is still called afterwards.
            try
            {                
                LogUtility.Initialize("\\FDOTPMTORD.Log", "\\Renvoto");
                PavementMarkingTool.Properties.Settings.Default.userLogFileName = LogUtility.LogFile;
            }
            catch ( ArgumentException ex)
            {
                System.Console.WriteLine("LOGGER EXCEPTION DURING RUN: " + ex.Message);
            }

            Log("PELTELIN PAVEMENT MARKING TOOL FOR ORD STARTED");

            //backup methods since settings not being saved properly        
            PavementMarkingTool.Properties.Settings.Default.PropertyChanged -= SaveSettings;
            // Each handler was removed just before, so it ends up subscribed once even if Run
            // executes again.
            PavementMarkingTool.Properties.Settings.Default.PropertyChanged += SaveSettings;
            Bentley.MstnPlatformNET.Session.Instance.OnMasterFileStart -= OnMasterFileStart;
            Bentley.MstnPlatformNET.Session.Instance.OnMasterFileStart += OnMasterFileStart;
            return 0;
        }

        /// <summary>
        /// Runs for each master file opened, and any failure in the pay item updates is logged
        /// rather than propagated.
        /// </summary>
        private static void OnMasterFileStart(DgnFile dgnFile)
        {
            try
            {
                Active.InfoMessage("PMT OnMasterFileStart: " + dgnFile.GetFileName());

                PayItemItemTypes payItemItemTypes = new PayItemItemTypes();
                payItemItemTypes.AlignmentPropertyUpdater(dgnFile);
                payItemItemTypes.LengthExpressionUpdater();
            }
            catch (Exception e)
            {
                LogEx(e);
            }
        }


        /// <summary>
        /// Order matters here. microstation must be set before the label key-in uses it, and
        /// settings must exist before the form, whose closing handler saves them. Each call builds
        /// a new FDOTPMT and MainForm, replacing the previous references.
        /// </summary>
        internal void LoadMain()
        {
            microstation = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            Program.InitSettings();

            Program.fdotpmt = new FDOTPMT();

            Program.mainform = new MainForm();
            Program.mainform.Show();
        }

        internal static Bentley.MstnPlatformNET.AddIn MyAddIn
        {
            get
            {
                return Program.App;
            }
        }

        /// <summary>
        /// Uses the text style named in the active settings when one is set, and otherwise the
        /// active file's current text style settings.
        /// </summary>
        public static DgnTextStyle GetActiveTextStyle()
        {
            DgnFile activeDgnFile = Session.Instance.GetActiveDgnFile();
            string textStyleName = Bentley.MstnPlatformNET.Settings.TextStyleName;
            if (textStyleName.Length > 0)
                return DgnTextStyle.GetByName(textStyleName, activeDgnFile);
            else
                return DgnTextStyle.GetSettings(activeDgnFile);

        }

        public static Program Instance()
        {
            return Program.App;
        }

        public static Program App { get; private set; }

        /// <summary>
        /// The MicroStation COM application, null until LoadMain runs.
        /// </summary>
        public static ustation microstation { get; private set; }

        /// <summary>
        /// The history lists are allocated before LoadSettings, so if loading throws, the exception
        /// is only logged and the lists remain empty rather than null.
        /// </summary>
        public static void InitSettings()
        {
            try
            {
                Program.settings = new AppSettings();                

                Program.settings.StripePayItemHistory00 = new List<PavementMarking>();
                Program.settings.StripePayItemHistory01 = new List<PavementMarking>();
                Program.settings.StripePayItemHistory02 = new List<PavementMarking>();
                Program.settings.StripePayItemHistory03 = new List<PavementMarking>();
                Program.settings.StripePayItemHistory04 = new List<PavementMarking>();
                Program.settings.StripePayItemHistory05 = new List<PavementMarking>();

                Program.settings.StripingExtraPayItemHistory00 = new List<PavementMarking>();
                Program.settings.StripingExtraPayItemHistory01 = new List<PavementMarking>();
                Program.settings.StripingExtraPayItemHistory02 = new List<PavementMarking>();
                Program.settings.StripingExtraPayItemHistory03 = new List<PavementMarking>();
                Program.settings.StripingExtraPayItemHistory04 = new List<PavementMarking>();
                Program.settings.StripingExtraPayItemHistory05 = new List<PavementMarking>();




                Program.settings.SeperatorPayItemHistory = new List<PavementMarking>();
                Program.settings.ChevronPayItemHistory = new List<PavementMarking>();
                Program.settings.EndCapPayItemHistory = new List<PavementMarking>();
                Program.settings.LoadSettings();                
            }
            catch (Exception e)
            {
                Program.LogEx(e);
            }
        }
        /// <summary>
        /// Writes the application's user settings on every property change, once per change.
        /// </summary>
        private static void SaveSettings(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            PavementMarkingTool.Properties.Settings.Default.Save();
        }

        public static DgnModel ActiveDgnModel { get { return Session.Instance.GetActiveDgnModel(); } }
        public static DgnFile ActiveDgnFile { get { return Session.Instance.GetActiveDgnFile(); } }
        /// <summary>
        /// Every message goes through LogError, informational ones included.
        /// </summary>
        public static void Log(string message)
        {
            LogUtility.LogError(message);
        }

        public static void LogEx(Exception ex)
        {
            LogUtility.LogEx(ex);
        }
    }

}
