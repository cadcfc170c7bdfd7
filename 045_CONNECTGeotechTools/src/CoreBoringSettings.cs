/*
 * Holds the options for building core boring report sheets. Each new instance copies tick lengths,
 * borehole width, cell library and level names from the saved application settings, and resolves
 * its text and dimension styles by name through ReportOfCoreBorings.
 */
using Bentley.DgnPlatformNET;

namespace CONNECTGeotechTools
{
    public class CoreBoringSettings
    {
        public int numberOfBoringsPerSheet = 3;
        public int numberOfSheetsToCreate = 1;
        public double yScaleExaggeration = 1.0;
        public double adjustPatternDensity = 1.0;
        public double MajorTickLength = Properties.Settings.Default.MajorTickLength;
        public double MinorTickLength = Properties.Settings.Default.MinorTickLength;
        public double BoreHoleWidth = Properties.Settings.Default.BoreHoleWidth;
        public double annotationScale = 360;
        public bool suppressLabTestLabels = false;
        public bool reduceLatTestTextSize = false;
        public bool structuralReport = true;

        public string boringDataInputFilename = string.Empty;
        public string cellLibraryName = Properties.Settings.Default.CellLibraryName;
        public string soilboxLevelName = Properties.Settings.Default.SoilBoxLevel;
        public string textLevelName = Properties.Settings.Default.TextLevel;
        /// <summary>
        /// These style lookups run in field initializers, so every new settings object repeats them
        /// using the names saved at that moment.
        /// </summary>
        public DgnTextStyle textStyle = ReportOfCoreBorings.GetTextStyleByName(Properties.Settings.Default.TextStyleName);
        public DimensionStyle dimensionStyle = ReportOfCoreBorings.GetDimensionStyleByName(Properties.Settings.Default.DimensionStyleName);
    }
}
