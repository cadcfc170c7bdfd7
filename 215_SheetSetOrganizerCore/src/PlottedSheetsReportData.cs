namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Holds the sheet set file, drawing, layout, plot device, media and output path for one
    /// plotted sheet.
    /// </summary>
    public class PlottedSheetsReportData
    {
        /// <summary>
        /// Every field starts as an empty string, so an unset value reads as "" rather than null.
        /// The setters accept null, so this holds only until a caller assigns one.
        /// </summary>
        private string plotDeviceName = "";
        private string mediaName = "";
        private string sheetSetFilePath = "";
        private string drawingFilePath = "";
        private string sheetLayoutName = "";
        private string outputFilePath = "";

        /// <summary>
        /// Gets or sets the name of the plot device.
        /// </summary>
        /// <value>The name of the plot device.</value>
        public string PlotDeviceName
        {
            get { return plotDeviceName; }
            set{plotDeviceName = value;}
        }

        /// <summary>
        /// Gets or sets the name of the media.
        /// </summary>
        /// <value>The name of the media.</value>
        public string MediaName
        {
            get { return mediaName; }
            set{mediaName = value;}
        }

        /// <summary>
        /// Gets or sets the sheet set file path.
        /// </summary>
        /// <value>The sheet set file path.</value>
        public string SheetSetFilePath
        {
            get { return sheetSetFilePath; }
            set{sheetSetFilePath = value;}
        }

        /// <summary>
        /// Gets or sets the drawing file path.
        /// </summary>
        /// <value>The drawing file path.</value>
        public string DrawingFilePath
        {
            get { return drawingFilePath; }
            set{drawingFilePath = value;}
        }

        /// <summary>
        /// Gets or sets the name of the sheet layout.
        /// </summary>
        /// <value>The name of the sheet layout.</value>
        public string SheetLayoutName
        {
            get { return sheetLayoutName; }
            set{sheetLayoutName = value;}
        }

        /// <summary>
        /// Gets or sets the output file path.
        /// </summary>
        /// <value>The output file path.</value>
        public string OutputFilePath
        {
            get { return outputFilePath; }
            set{outputFilePath = value;}
        }
    }
}
