/*
 * A MicroStation add-in that sets up logging, settings persistence and file-open handlers when it
 * starts, and exposes key-in commands that open the main form or draw a cell group. Program's
 * constructor stores the COM application and the add-in instance in static properties, and the
 * key-ins and PlaceCellsAtCursor read them from there. The add-in must therefore be constructed
 * before either is used. PlaceCellsAtCursor is an interactive locate command. Start restricts
 * locating to linear elements, LocateFilter keeps the first one found and starts dynamics,
 * Dynamics redraws the cell group at the cursor, and Accept draws it for good and restarts
 * locating.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using Bentley.GeometryNET;
using Bentley.Windowing;
using Bentley.Interop.MicroStationDGN;
using Common;
using System.Drawing.Drawing2D;
using System.Collections.ObjectModel;
using Bentley.MstnPlatformNET.InteropServices;
using Application = Bentley.Interop.MicroStationDGN.Application;
using View = Bentley.Interop.MicroStationDGN.View;


namespace PlaceBlockGroup
{
    #region PlaceCellsAtCursor Class

    /// <summary>
    /// Locate command events driven by MicroStation: Start runs first, then LocateFilter for each
    /// candidate, then Dynamics on cursor moves and Accept on each data point, with Cleanup at the
    /// end.
    /// </summary>
    class PlaceCellsAtCursor : ILocateCommandEvents
    {
        private List<Element> alignmentelements = null;

        /// <summary>
        /// Evaluated once, when the instance is created, through Program.microstation, so every
        /// cell group this instance draws shares one graphic group number.
        /// </summary>
        private int GraphicGroup { get; } = Program.microstation.UpdateGraphicGroupNumber();
        /// <summary>
        /// Gate for LocateFilter: only the first qualifying element is stored; Start resets it to
        /// zero.
        /// </summary>
        private int elementcount { get; set; }

        private Element locatedelement { get; set; }

        //This accpeso a data point.
        public void Accept(Element e, ref Point3d Point, View View)
        {
            // Normal mode draws the group for good rather than as a temporary dynamic image;
            // StartLocate(this) then begins another locate cycle with this same object.
            PlaceCellsUtility.DrawCellGroup(GraphicGroup, locatedelement, ref Point, View, MsdDrawingMode.Normal);
            Program.microstation.CommandState.StartLocate(this);
        }

        public void LocateFailed(){}

        public void LocateFilter(Element e, ref Point3d Point, ref bool Accepted)
        {
            // Lines, arcs, complex strings and multilines are handled; any other element returns
            // without touching Accepted.
            if (e.IsLineElement() || e.IsArcElement() || e.IsComplexStringElement() || e.IsMultiLineElement())
            {
                if (elementcount == 0)
                {
                    // For the first qualifying element, its details go to the GUI and it is kept
                    // for drawing. Dynamics is started so cursor moves reach the Dynamics method.
                    ElementInfoToGUI.ShowElementTypeInGUI(e);
                    ElementInfoToGUI.ShowPlacementRangeInGUI(e);
                    locatedelement = e;
                    Program.microstation.CommandState.StartDynamics();
                    elementcount++;
                    Accepted = true;
                }
            }
            else
            {
                return;
            }
        }

        public void LocateReset()
        {

        }

        public void Cleanup()
        {
            // Turns off the alignment cache that Start turned on.
            AlignmentUtility.UseCache(false);
        }

        public void Start()
        {
            elementcount = 0;
            alignmentelements = new List<Element>();
            AlignmentUtility.UseCache(true);
            // Excluding all types and then including four means only lines, arcs, complex strings
            // and line strings are offered while locating.
            LocateCriteria locatecriteria = Program.microstation.CommandState.CreateLocateCriteria(false);
            locatecriteria.ExcludeAllTypes();
            locatecriteria.IncludeType(MsdElementType.Line);
            locatecriteria.IncludeType(MsdElementType.Arc);
            locatecriteria.IncludeType(MsdElementType.ComplexString);
            locatecriteria.IncludeType(MsdElementType.LineString);
            Program.microstation.CommandState.SetLocateCriteria(locatecriteria);
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand("Cell Group");
            Program.microstation.ShowPrompt("Select Element");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            // Redraws the whole group at the current cursor point in the mode MicroStation passes,
            // using the element stored by LocateFilter.
            PlaceCellsUtility.DrawCellGroup(GraphicGroup, locatedelement, ref Point, View, DrawMode);
        }
    }
    #endregion

    #region Main Class
    [AddIn(MdlTaskID = "PlaceCellGroupORD")]
    public sealed class Program : AddIn
    {
        //FORMS
        public static MainForm mainform = null;


        //GLOBALS
        public static AppSettings Settings = new AppSettings();


        #region PAY ITEM GLOBALS
        public static Conduits conduit = null;
        public static List<Conduits> ConduitPayItemsList = null;
        #endregion


        #region PLACE BLOCK GLOBALS
        public static ObservableCollection<Common.Block> BlockItemTypesList = null;
        public static ObservableCollection<Common.Block> BlockItemTypesListUpStream = null;
        public static ObservableCollection<Common.Block> BlockItemTypesListDownStream = null;
        #endregion


        public static Common.AECObjects.AECMergeDatabase aecdb { get; set; }
        public static Program App { get; private set; }

        public static Application microstation { get; private set; }
        /// <summary>
        /// Sets the statics that Instance(), the key-ins and PlaceCellsAtCursor rely on.
        /// </summary>
        public Program(IntPtr mdlDesc) : base(mdlDesc)
        {
            App = this;
            microstation = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp; //Bentley.Interop.MicroStationDGN.Application
        }

        protected override int Run(string[] commandLine)
        {
            string userLogFile = null;
            try
            {
                // If initialization throws ArgumentException, the message goes to the console, the
                // user log file setting is left unchanged, and startup continues.
                LogUtility.Initialize("\\PELTELINTrafficPlanning.Log", "\\Renvoto");
                userLogFile = LogUtility.LogFile;
                Properties.Settings.Default.userLogFileName = userLogFile;
            }
            catch (ArgumentException ex)
            {
                Console.WriteLine("LOGGER EXCEPTION DURING RUN: " + ex.Message);
            }

            Log(">>PELTELIN PLACE CELL GROUP ORD STARTED");

            // Removing each handler before adding it leaves a single subscription even if Run is
            // called more than once.
            Properties.Settings.Default.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(SaveSettings);
            Properties.Settings.Default.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(SaveSettings);
            Bentley.MstnPlatformNET.Session.Instance.OnMasterFileStart -= new Bentley.MstnPlatformNET.Session.DgnFileEventHandler(OnMasterFileStart);
            Bentley.MstnPlatformNET.Session.Instance.OnMasterFileStart += new Bentley.MstnPlatformNET.Session.DgnFileEventHandler(OnMasterFileStart);

            try
            {
                // A failure here is reported to the user and logged, and Run still returns 0.
                ProjectWise.ProjectWiseManagement.InitializeSupport(false);
            }
            catch (Exception)
            {
                Active.InfoMessage("ProjectWise Failed to Initialize. Check that pwbridge.dll and pwbridge.net.dll exist in executable folder.");
                LogUtility.LogError("ProjectWise Failed to Initialize. Check that pwbridge.dll and pwbridge.net.dll exist in executable folder.");
            }

            return 0;
        }

        /// <summary>
        /// Runs for each master file opened and applies the property and length-expression updaters
        /// to it; exceptions are logged so opening the file is not interrupted.
        /// </summary>
        private static void OnMasterFileStart(DgnFile dgnFile)
        {
            try
            {
                Active.InfoMessage("PCG OnMasterFileStart: " + dgnFile.GetFileName());
                var conduitsDropdown = new PayItemItemTypes();
                conduitsDropdown.AlignmentPropertyUpdater(dgnFile);
    
                var conduitsDropdownAndLengthExpr = new ConduitPayItemItemTypes();
                conduitsDropdownAndLengthExpr.AlignmentPropertyUpdater(dgnFile);
                conduitsDropdownAndLengthExpr.LengthExpressionUpdater(dgnFile);
            }
            catch (Exception ex)
            {
                LogEx(ex);
            }
        }

        internal void LoadMain()
        {
            Log("   OPEN MAIN FORM");
            // Each call creates and shows a new MainForm and replaces the reference in mainform.
            mainform = new MainForm();
            mainform.Show();
            Log("   FORM DISPLAY COMPLETE");
        }

        /// <summary>
        /// Saves all settings whenever any single property changes.
        /// </summary>
        private static void SaveSettings(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            Properties.Settings.Default.Save();
        }


        public static Program Instance()
        {
            return App;
        }

        /// <summary>
        /// Loads and initialises the settings
        /// </summary>
        public static void InitSettings()
        {
            try
            {
                // The history is cleared first so loaded entries replace, rather than add to,
                // those already in memory.
                Settings.ConduitPayItemHistory.Clear();
                Settings.LoadSettings();
            }
            catch (Exception ex)
            {
                LogEx(ex);
            }
        }

        /// <summary>Gets the active dgn model.</summary>
        /// <value>The active dgn model.</value>
        public static DgnModel ActiveDgnModel
        {
            get
            {
                return Session.Instance.GetActiveDgnModel();
            }
        }

        /// <summary>Gets the active dgn file.</summary>
        /// <value>The active dgn file.</value>
        public static DgnFile ActiveDgnFile
        {
            get
            {
                return Session.Instance.GetActiveDgnFile();
            }
        }

        /// <summary>Logs an error to the log file.</summary>
        public static void Log(string message)
        {
            // Messages are written through LogError, so plain status lines go to the same log as
            // errors.
            LogUtility.LogError(message);
        }

        /// <summary>Logs an error from an exception to the log file.</summary>
        public static void LogEx(Exception ex)
        {
            LogUtility.LogEx(ex);
        }


    }

    #endregion

    #region ManageFormKeyins
    public class Keyin
    {
        /// <summary>
        /// Key-in handler that opens the main form on the add-in instance.
        /// </summary>
        public static void CmdLoadMain(string unparsed)
        {
            Program.Instance().LoadMain();

        }


        public static void CmdUpdateStation(string unparsed)
        {
        }

        public static void CmdDrawCellGroup(string unparsed)
        {
          
            // The three custom draw flags are cleared before the key-in is parsed. Because of the
            // handler above, these assignments also trigger settings saves.
            Properties.Settings.Default.userCustomDownstreamDraw = false;
            Properties.Settings.Default.userCustomUpstreamDraw = false;
            Properties.Settings.Default.userCustomCenterDraw = false;

            var inst = Program.Instance();

                var cellParams = Common.DrawCellGroupParams.Create(unparsed);

                // Create returns null for key-in text it cannot use, and in that case nothing is
                // drawn.
                if (cellParams != null)
                {
                    PlaceCellsUtility.DrawCellGroup(cellParams);
                }



        }



    }


    #endregion
}
