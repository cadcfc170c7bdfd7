/*
 * Plain data types for a core-boring report: named scale values, the report settings, holders for
 * note and bore-hole elements, a min/max pair and sheet size entries. CoreBoringSettings takes
 * most of its defaults from the application's saved settings. It also resolves its text and
 * dimension styles by name each time an instance is constructed.
 */
using System.Collections.Generic;
using System.Windows.Forms;

using Bentley.Interop;
using Bentley.Interop.MicroStationDGN;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MicroStation;


using CADD = PELTELIN.CADD.Common.CADDCommon.CADDCommonUserSettings;
// Element and DimensionStyle here are the host's .NET types (the report fills these lists with them), not the COM
// interop's of the same names.
using Element = Bentley.DgnPlatformNET.Elements.Element;
using DimensionStyle = Bentley.DgnPlatformNET.DimensionStyle;

namespace MSGeotechnicalTools
{
    public class Scale
    {
        public string Name { get; set; }
        public double Value { get; set; }
    }

    public class CoreBoringSettings
    {
        /// <summary>
        /// A new settings object lays out three borings per sheet on one sheet until these are
        /// changed.
        /// </summary>
        public int numberOfBoringsPerSheet = 3;
        public int numberOfSheetsToCreate = 1;
        public double yScaleExaggeration = 1.0;
        public double adjustPatternDensity = 1.0;
        public double MajorTickLength = Properties.Settings.Default.MajorTickLength;
        public double MinorTickLength = Properties.Settings.Default.MinorTickLength;
        public double BoreHoleWidth = Properties.Settings.Default.BoreHoleWidth;
        public double annotationScale = 360.0;
        /// <summary>
        /// Default sheet length and height, in the same units as the PELTELINSheetSizes entries
        /// parsed from sheetSizes.
        /// </summary>
        public double sheetLength = 1.25;
        public double sheetHeight = .80;
        public bool suppressLabTestLabels = false;
        public bool reduceLatTestTextSize = false;
        public bool structuralReport = true;
        public string boringDataInputFilename = string.Empty;

        public string cellLibraryName = Properties.Settings.Default.CellLibraryName;
        public string soilboxLevelName = Properties.Settings.Default.SoilBoxLevel;
        public string textLevelName = Properties.Settings.Default.TextLevel;
        public string sheetSizes = Properties.Settings.Default.SheetSizes;
        public string dimensionLevelName = Properties.Settings.Default.DimensionLevel;

        /// <summary>
        /// Field initializers run for every new CoreBoringSettings, so both styles are looked up
        /// once, at construction. Changing the style names in the saved settings afterwards does
        /// not update an existing instance.
        /// </summary>
        public DgnTextStyle textStyle = ReportOfCoreBorings.GetTextStyleByName(Properties.Settings.Default.TextStyleName);
        public DimensionStyle dimensionStyle = ReportOfCoreBorings.GetDimensionStyleByName(Properties.Settings.Default.DimensionStyleName);
    }

    internal class NoteElement
    {
        public TextBlock textBlock = null;
        public Element leaderElement = null;
        public NoteCellHeaderElement notCellHeaderElement = null;
        /// <summary>
        /// Each note gets its own array of three points, all starting at the default DPoint3d value
        /// until filled in.
        /// </summary>
        public DPoint3d[] points = new DPoint3d[3];
    }

    internal class DoubleMinMax
    {
        /// <summary>
        /// Field initializers run before the constructor body, so the NaN defaults below are always
        /// replaced by the arguments. NaN remains only when it is passed in.
        /// </summary>
        public DoubleMinMax(double minIn, double maxIn)
        {
            Min = minIn;
            Max = maxIn;
        }

        public double Min = double.NaN;
        public double Max = double.NaN;
    }

    /// <summary>
    /// A container to hold the bore hole items
    /// </summary>
    internal class BoreHoleElementContainer
    {
        /// <summary>
        /// Both lists start empty for each container, and LeftLimit and RightLimit stay 0 until
        /// assigned.
        /// </summary>
        public List<Element> elementList = new List<Element>();
        public List<NoteElement> noteList = new List<NoteElement>();
        public double LeftLimit;
        public double RightLimit;
    }

    /// <summary>
    /// Holds one sheet size as a label with its length and height.
    /// </summary>
    public class PELTELINSheetSizes
    {
        public string Label { get; set; }
        public double Length { get; set; }
        public double Height { get; set; }
    }
}
