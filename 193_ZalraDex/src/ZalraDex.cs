/*
 * Forms the host add-in's entry point and the shared state that the rest of the program reads and
 * writes. When the host runs the add-in, Run stores this instance and the resource manager in
 * static fields, which Instance and ResourceManager then expose. Key-in commands pass their raw
 * argument text straight through to MainWindow. Globals keeps process-wide collections of points,
 * alignments and feature names, plus settings and a single HTTP client. PointInfo, AlignmentInfo
 * and Label are plain property bags with no logic.
 */
using System;
using System.Collections.Generic;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;
using System.Resources;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET.Elements;
using System.Xml.Serialization;
using ZalraDex;
using System.Net.Http;
using Bentley.RalmeNo.GeometryModel.SDK;
using ZalraDex.Properties;
using System.Collections.ObjectModel;

namespace ZalraDex
{
    [AddIn(MdlTaskID = "ZalraDexApp")]
    public class ZalraDexApp : AddIn
    {
        /// <summary>
        /// Stays null until Run executes, so Instance returns null if it is read before then.
        /// </summary>
        static ZalraDexApp s_ZalraDexApp;
        static ResourceManager s_ResourceManager;        

        /// <summary>
        /// The host calls this with its module descriptor, which is forwarded to the base AddIn
        /// class.
        /// </summary>
        ZalraDexApp (IntPtr mdlDesc) : base (mdlDesc)
            {
            }

        /// <summary>
        /// Captures the singleton and the resource manager, then returns 0; the commandLine
        /// argument is ignored.
        /// </summary>
        protected override int Run (String[] commandLine)
            {
            s_ZalraDexApp = this;            
            s_ResourceManager = ZalraDex.Properties.Resources.ResourceManager;
            return 0;
            }

        internal static ZalraDexApp Instance
            {
            get { return s_ZalraDexApp; }
            }

        internal static ResourceManager ResourceManager
            {
            get { return s_ResourceManager; }
            }
        }

    public class PointInfo
    {
        public string PointName { get; set; }

        public string PointFeatureName { get; set; }

        public string PointDescription { get; set; }

        public string PointDGNFileName { get; set; }

        /// <summary>
        /// PointX/Y/Z and Easting/Northing/Elevation are separate triples with nothing here linking
        /// them, so each must be set on its own.
        /// </summary>
        public double PointX { get; set; }

        public double PointY { get; set; }

        public double PointZ { get; set; }        

        public double Easting { get; set; }

        public double Northing { get; set; }

        public double Elevation { get; set; }

        public ElementId ElementId { get; set; }

        public string PointType { get; set; }

    }

    public class AlignmentInfo
    {
        public string AlignmentName { get; set; }
        public Alignment Alignment { get; set; }
    }

    public static class Globals
    {
        public static bool isPW = false;

        public static int PIDFolderID = 0;

        public static string PIDFolder;
        public static string PIDFolderPath;

        /// <summary>
        /// Observable collections raise change notifications on add and remove, so any views bound
        /// to them stay in step with the shared lists.
        /// </summary>
        public static ObservableCollection<PointInfo> pointsList = new ObservableCollection<PointInfo>();
        public static ObservableCollection<AlignmentInfo> alignmentsList = new ObservableCollection<AlignmentInfo>();
        public static List<string> SurveyFeatureNames = new List<string>();

        /// <summary>
        /// This is evaluated once, when the Globals type is first initialized, from whichever model
        /// is active at that moment. Switching the active model afterwards does not update it, so
        /// conversions that use it keep the first model's factor.
        /// </summary>
        public static double uor = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
        public static bool allPoints = false;
        public static bool readSurveyCodes = false;

        public static UInt32 SessionPointer = 0;

        /// <summary>
        /// A single instance is created with the type and shared by everyone who reads
        /// Globals.client.
        /// </summary>
        public static readonly HttpClient client = new HttpClient();


        //Google Standard Paramaters
        public static string googleVersion = "1";
        public static string googleTrackingID = "UA-XXXXXXXXX-X";
        public static string googleAppStandard = "RegionConnect";
        public static string AppName = "GeometryPoints";    
        public static string googleT = "screenview";    
        public static string AppVersion = "";
    }


    class Keyins
    {
        /// <summary>
        /// Forwards the unparsed key-in text unchanged; MainWindow interprets it.
        /// </summary>
        public static void Open(string unparsed)
        {
            MainWindow.OpenWindow(unparsed);
        }

        /// <summary>
        /// Like Open, this forwards the raw key-in text to MainWindow without changing it.
        /// </summary>
        public static void Close(string unparsed)
        {
            MainWindow.CloseWindow(unparsed);
        }
    }

    public class Label
    {
        /// <summary>
        /// The toggles are nullable, so each one can be true, false or unset, and anyone who reads
        /// them has to handle null. Lead lengths are kept as text, not numbers.
        /// </summary>
        public bool? LeadToggle { get; set; }

        public string Lead1Length { get; set; }

        public string Lead2Length { get; set; }

        public double TextOffset { get; set; }

        public bool? NameToggle { get; set; }

        public string PtName { get; set; }

        public string NamePrefix { get; set; }

        public string NameSuffix { get; set; }

        public bool? DescToggle { get; set; }

        public string PtDesc { get; set; }

        public string DescPrefix { get; set; }

        public string DescSuffix { get; set; }

        public bool? StationToggle { get; set; }

        public string Station { get; set; }

        public string StationPrefix { get; set; }

        public string StationSuffix { get; set; }

        public bool? OffsetToggle { get; set; }

        public string OffsetPrefix { get; set; }

        public string OffsetSuffix { get; set; }

        public bool? SideToggle { get; set; }

        public string LeftPrefix { get; set; }

        public string LeftSuffix { get; set; }

        public string RightPrefix { get; set; }

        public string RightSuffix { get; set; }

        public bool? ElevationToggle { get; set; }

        public double Elevation { get; set; }

        public string ElevationPrefix { get; set; }

        public string ElevationSuffix { get; set; }

        public bool? CoordinatesToggle { get; set; }

        public double Northing { get; set; }

        public double Easting { get; set; }

        public string NorthPrefix { get; set; }

        public string NorthSuffix { get; set; }

        public string EastPrefix { get; set; }

        public string EastSuffix { get; set; }

        public bool? LatLongToggle { get; set; }

        public double Latitude { get; set; }

        public double Longitude { get; set; }

        public string LatPrefix { get; set; }

        public string LatSuffix { get; set; }

        public string LongPrefix { get; set; }

        public string LongSuffix { get; set; }     

        public double Angle { get; set; }

        public string AngleFormat { get; set; }

        public bool? GSFToogle { get; set; }

        public string GSF { get; set; }

        public string GSFPrefix { get; set; }

        public string GSFSuffix { get; set; }

        /// <summary>
        /// Unlike the other members, this is an integer count, not a toggle or text value, and it
        /// defaults to 0.
        /// </summary>
        public int NoGCSEncountered { get; set; }        
    }
}
