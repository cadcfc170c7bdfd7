/*
 * Carries the quantity results and descriptive attributes for one DGN element: measured lengths,
 * areas and volume, station and coordinate text, project and work-zone notes, and the pay items
 * attached to it. Apart from Count, every property starts at an empty string, zero or false, so
 * unfilled values read as blanks rather than null.
 */
using System.Collections.Generic;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

namespace PELTELIN.CADD.Bentley.Connect
{
    public class ElementQuantityData
    {
        public ElementQuantityData()
        {
          // Element stays null until a caller assigns the element that the quantities describe.
          Element = null;
        }

        public bool Is3DElement { get ; set ; } = false;
        public Element Element;
        /// <summary>
        /// Defaults to 1, so a single element counts once without anything being set.
        /// </summary>
        public int Count { get; set; } = 1;

        public string AlignmentName { get; set; } = "";
        public double AreaPlanar { get; set; } = 0.0;
        public double AreaSlope { get; set; } = 0.0;
        public double AreaMesh { get; set; } = 0.0;
        public double Length { get; set; } = 0.0;
        public double LengthPlanar { get; set; } = 0.0;
        /// <summary>
        /// Thickness and the width values are kept as text, unlike the numeric measurements around
        /// them.
        /// </summary>
        public string Thickness { get; set; } = "";
        public double Volume { get; set; } = 0.0;
        public string Width { get; set; } = "";
        public string BarrierWidth { get; set; } = "";
        public string HazzardWidth { get; set; } = "";

        /// <summary>
        /// Stations and their northing and easting values are stored as text; SortStation is the
        /// only numeric station value.
        /// </summary>
        public string BeginStation { get; set; } = "";
        public string EndStation { get; set; } = "";
        public string NorthingBeginStation { get; set; } = "";
        public string NorthingEndStation { get; set; } = "";
        public string EastingBeginStation { get; set; } = "";
        public string EastingEndStation { get; set; } = "";

        public double SortStation { get; set; } = 0.0;
        public double BeginOffset { get; set; } = 0.0;
        public double EndOffset { get; set; } = 0.0;

        public string FinancialProjectNumber { get; set; } = "";
        public string ConstructionPhase { get; set; } = "";
        public string ConstructionRemarks { get; set; } = "";

        public string DesignNotes { get; set; } = "";
        public string LengthRestriction { get; set; } = "";
        public string LocationDescription { get; set; } = "";
        public string TestLevel { get; set; } = "";
        public string WorkZoneSpeed { get; set; } = "";
        public string FeatureName { get; set; } = "";

        public string Duration { get; set; } = "";
        public string Frequency { get; set; } = "";
        public string Cycles { get; set; } = "";
        public string AcresPerCycle { get; set; } = "";

        public double ExtraLength { get; set; } = 0.0;

        /// <summary>
        /// Both objects are created with each instance, so callers can add pay items or set values
        /// without a null check, unless a field is reassigned.
        /// </summary>
        public List<PayItemData> PayItemDataList = new List<PayItemData>();
        public ComputeMethodAdhocData ComputeMethodOverrides = new ComputeMethodAdhocData();
    }

    
}
