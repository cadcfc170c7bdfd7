/*
 * Defines the quantity takeoff data model. It holds a takeoff result (a baseline alignment plus
 * per-object records), the option sets behind report and summary-table palettes, and the
 * per-object record. That record carries geometry, station and offset ranges, raw XData lists and
 * resolved pay items. PayItemXmlDataLoader reads EntityPayItemDataList, treats string-coded
 * entries as pay item ids, and appends a PayItemData to PayItemDataList for each id it resolves.
 * Collections and nested objects are created when declared, so callers can add to them without
 * null checks.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace GalviVio.Data_Classes {
    /// <summary>
    /// Both members are created in the constructor, so a new takeoff starts with an empty object
    /// list and an unnamed alignment.
    /// </summary>
    public class QuantityTakeoffData {
        public QuantityTakeoffData() {
            this.QuantityTakeoffObjectsList = new List<QuantityTakeoffObjectData>();
            this.BaselineAlignment = new AlignmentData();
        }
        public List<QuantityTakeoffObjectData> QuantityTakeoffObjectsList { get; set; }
        public AlignmentData BaselineAlignment { get; set; }
    }
    /// <summary>
    /// Shared palette options, with every flag off by default. BaselineAlignmentData is not
    /// initialised and stays null until it is assigned, unlike
    /// QuantityTakeoffData.BaselineAlignment.
    /// </summary>
    public class PaletteData {
        public PaletteData() {
            this.OutputUpperCase = false;
            this.IncludeXrefFiles = false;
            this.IncludeNonAlignmentAssociatedObjects = false;
            this.IncludeDrainageObjects = false;
            this.IncludeEntityManagerObjects = false;
        }
        public AlignmentData BaselineAlignmentData { get; set; }
        public bool IncludeEntityManagerObjects { get; set; }
        public bool IncludeDrainageObjects { get; set; }
        public bool IncludeNonAlignmentAssociatedObjects { get; set; }
        public bool IncludeXrefFiles { get; set; }
        public bool OutputUpperCase { get; set; }
    }
    /// <summary>
    /// Adds a station window and left and right offset limits to the shared options. All of them
    /// start at 0, and ReportExtents starts empty.
    /// </summary>
    public class QuantityReportsPaletteData : PaletteData {
        public QuantityReportsPaletteData() {
            this.ReportExtents = "";
            this.OffsetRight = 0;
            this.OffsetLeft = 0;
            this.EndingStation = 0;
            this.StartingStation = 0;
        }
        public string ReportExtents { get; set; }
        public double StartingStation { get; set; }
        public double EndingStation { get; set; }
        public double OffsetLeft { get; set; }
        public double OffsetRight { get; set; }
    }
    /// <summary>
    /// One flag per summary table category plus output choices. Every flag starts false and
    /// OutputFileDirectory starts empty, so nothing is selected until the palette sets it.
    /// </summary>
    public class SummaryTablesPaletteData : PaletteData {
        public SummaryTablesPaletteData() {
            this.BarrierWallsChecked = false;
            this.CurbAndTrafficSeparatorsChecked = false;
            this.DitchPavementChecked = false;
            this.DrivewaysChecked = false;
            this.EdgedrainChecked = false;
            this.ErosionControlChecked = false;
            this.FencingChecked = false;
            this.FrenchDrainChecked = false;
            this.GuardrailChecked = false;
            this.MailboxesChecked = false;
            this.MiscAsphaltChecked = false;
            this.PavementChecked = false;
            this.PedestrianLCDChecked = false;
            this.PerformanceTurfChecked = false;
            this.PermanentCrashCushionsChecked = false;
            this.PermanentCrashCushions2019Checked = false;
            this.RailingChecked = false;
            this.SideWalkChecked = false;
            this.TemporaryCrashCushionsChecked = false;
            this.TrenchDrainChecked = false;
            this.TurnoutsChecked = false;
            this.UnderdrainChecked = false;
            this.UtilityAdjustmentsChecked = false;
            this.CreateCsvFiles = false;
            this.OpenOutputFiles = false;
            this.OutputFileDirectory = "";
        }
        public bool BarrierWallsChecked { get; set; }
        public bool CurbAndTrafficSeparatorsChecked { get; set; }
        public bool DitchPavementChecked { get; set; }
        public bool DrivewaysChecked { get; set; }
        public bool EdgedrainChecked { get; set; }
        public bool ErosionControlChecked { get; set; }
        public bool FencingChecked { get; set; }
        public bool FrenchDrainChecked { get; set; }
        public bool GuardrailChecked { get; set; }
        public bool MailboxesChecked { get; set; }
        public bool MiscAsphaltChecked { get; set; }
        public bool PavementChecked { get; set; }
        public bool PedestrianLCDChecked { get; set; }
        public bool PerformanceTurfChecked { get; set; }
        public bool PermanentCrashCushionsChecked { get; set; }
        public bool PermanentCrashCushions2019Checked { get; set; }
        public bool RailingChecked { get; set; }
        public bool SideWalkChecked { get; set; }
        public bool TemporaryCrashCushionsChecked { get; set; }
        public bool TrenchDrainChecked { get; set; }
        public bool TurnoutsChecked { get; set; }
        public bool UnderdrainChecked { get; set; }
        public bool UtilityAdjustmentsChecked { get; set; }
        public bool CreateCsvFiles { get; set; }
        public bool OpenOutputFiles { get; set; }
        public string OutputFileDirectory { get; set; }
    }
    /// <summary>
    /// Only Name is initialised. ObjectId keeps the struct default, ObjectId.Null, and both
    /// stations start at 0 until assigned.
    /// </summary>
    public class AlignmentData {
        public AlignmentData() {
            this.Name = "";
        }
        public ObjectId ObjectId { get; set; }
        public string Name { get; set; }
        public double StartingStation { get; set; }
        public double EndingStation { get; set; }
    }
    /// <summary>
    /// One drawing object in a takeoff: identity, measured quantities, station and offset extent,
    /// sample points, raw XData and the pay items resolved from it. Count is a double, like Length
    /// and Area.
    /// </summary>
    public class QuantityTakeoffObjectData {
        public ObjectId ObjectId { get; set; }
        public string ObjectHandle { get; set; } = "";
        public string ObjectTypeName { get; set; } = "";
        public System.Type ObjectType { get; set; }
        public string ObjectName { get; set; } = "";
        public double Length { get; set; }
        public double Area { get; set; }
        public double Count { get; set; }
        public double StartStation { get; set; }
        public double EndStation { get; set; }
        /// <summary>
        /// MinOffset and MaxOffset, with StartStation and EndStation, describe the object's extent
        /// along the baseline. All start at 0.
        /// </summary>
        public double MinOffset { get; set; }
        public double MaxOffset { get; set; }
        /// <summary>
        /// The station the summary rows sort by: the start station.
        /// </summary>
        public double SortStation => StartStation;
        /// <summary>
        /// Starts as an empty collection, never null, so points can be added directly.
        /// </summary>
        public Point3dCollection DataPoints { get; set; } = new Point3dCollection();
        internal EntityManagerXData EntityManagerXData { get; set; } = new EntityManagerXData();
        internal EntityManagerData EntityManagerData { get; set; } = new EntityManagerData();
        /// <summary>
        /// Its EntityPayItemDataList is what LoadPayItemData scans for pay item ids.
        /// </summary>
        internal EntityPayItemXData PayItemXData { get; set; } = new EntityPayItemXData();
        internal PayItemFormulaParametersXData FormulaParameterXData { get; set; } = new PayItemFormulaParametersXData();
        /// <summary>
        /// LoadPayItemData adds one entry here for each pay item id it finds in AECMERGE.xml.
        /// </summary>
        internal List<PayItemData> PayItemDataList { get; set; } = new List<PayItemData>();
    }
    /// <summary>
    /// Raw XData lists, kept as TypedValue sequences exactly as read, with no parsing at this
    /// level.
    /// </summary>
    internal class EntityManagerXData {
        public List<TypedValue> EntityManagerXDataList { get; set; } = new List<TypedValue>();
    }
    internal class EntityPayItemXData {
        public List<TypedValue> EntityPayItemDataList { get; set; } = new List<TypedValue>();
    }
    internal class PayItemFormulaParametersXData {
        public List<TypedValue> FormulaParametersList { get; set; } = new List<TypedValue>();
    }
    /// <summary>
    /// One pay item resolved for an object. The strings come from the matching PayItem element, and
    /// ComputedQuantity stays 0 until something computes it.
    /// </summary>
    internal class PayItemData {
        public string CategoryTitle { get; set; } = "";
        public string CategoryDescription { get; set; } = "";
        public string PayItemId { get; set; } = "";
        public string PayItemType { get; set; } = "";
        public string Description { get; set; } = "";
        public string GroupId { get; set; } = "";
        public string SpecBookVersion { get; set; } = "";
        internal PayItemComputeMethodData ComputeMethodData { get; set; } = new PayItemComputeMethodData();
        public double ComputedQuantity { get; set; }
    }
    /// <summary>
    /// Compute-method parameters, all held as text. The loader here upper-cases UnitOfMeasure and
    /// ComputeMethod and stores adhoc values as written. ComputeMethod3D, AddQty, Duration,
    /// Frequency and ExtraLength are not among its adhoc names and stay empty there.
    /// </summary>
    internal class PayItemComputeMethodData {
        public string ComputeMethod { get; set; } = "";
        public string ComputeMethod3D { get; set; } = "";
        public string ComputeMethodDescription { get; set; } = "";
        public string UnitOfMeasure { get; set; } = "";
        public string QuantityFactor { get; set; } = "";
        /// <summary>
        /// Filled from the adhoc whose name equals the item's unit of measure; unset (null, read as 0) until then.
        /// </summary>
        public string QuantityValue { get; set; }

        public string AddQty { get; set; } = "";
        public string Cycles { get; set; } = "";
        public string Days { get; set; } = "";
        public string Duration { get; set; } = "";
        public string Frequency { get; set; } = "";
        public string ExtraLength { get; set; } = "";
        public string Layers { get; set; } = "";
        public string Pounds { get; set; } = "";
        public string Rate { get; set; } = "";
        public string Skip { get; set; } = "";
        public string Slope { get; set; } = "";
        public string Stripe { get; set; } = "";
        public string Thickness { get; set; } = "";
        public string Weight { get; set; } = "";
    }
}
