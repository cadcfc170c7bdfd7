/*
 * Carries a set of string settings and one yes/no flag as mutable properties, each backed by a
 * field with no validation, so any value a caller assigns, null included, is read back unchanged.
 */
using SheetSetOrganizer;
namespace SheetSetOrganizer
{
    public class PlottedSheetsReportData
    {
        #region Private Variables

        /// <summary>
        /// Every string field starts as an empty string rather than null, so a fresh instance reads
        /// back empty values until a caller sets them.
        /// </summary>
        private string plotDeviceName = "";
        private string mediaName = "";
        private string sheetSetFilePath = "";
        private string drawingFilePath = "";
        private string sheetLayoutName = "";
        private string outputFilePath = "";
        /// <summary>
        /// Starts true, so a new instance reports plotting as allowed unless a caller sets it to
        /// false.
        /// </summary>
        private bool allowPlotting = true;

        #endregion

        #region Properties

        public string PlotDeviceName
        {
            get { return plotDeviceName; }
            set { plotDeviceName = value; }
        }

        public string MediaName
        {
            get { return mediaName; }
            set { mediaName = value; }
        }

        public string SheetSetFilePath
        {
            get { return sheetSetFilePath; }
            set { sheetSetFilePath = value; }
        }

        public string DrawingFilePath
        {
            get { return drawingFilePath; }
            set { drawingFilePath = value; }
        }

        public string SheetLayoutName
        {
            get { return sheetLayoutName; }
            set { sheetLayoutName = value; }
        }

        public string OutputFilePath
        {
            get { return outputFilePath; }
            set { outputFilePath = value; }
        }

        public bool AllowPlotting
        {
            get { return allowPlotting; }
            set { allowPlotting = value; }
        }

        #endregion
    }
}
