namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Report data for one validation error on one sheet. It keeps the sheet's current values next
    /// to the values originally read from the sheet set.
    /// </summary>
    public class ValidationErrorReportData
    {
        /// <summary>
        /// The error type and message default to empty strings. Every other field below defaults to
        /// a single space.
        /// </summary>
        private string errorType = "";
        private string errorMessage = "";
        /// <summary>
        /// A single-space default means an unset field still has one character. A test for an empty
        /// string will not treat these fields as unset.
        /// </summary>
        private string dstFilePath = " ";
        private string dwgFilePath = " ";
        private string outputFilePath = " ";
        private string componentName = " ";
        private string sheetNumber = " ";
        private string sheetTitle = " ";
        private string sheetName = " ";
        private string sheetDescription = " ";
        /// <summary>
        /// The Original fields pair with ComponentName, SheetNumber, SheetTitle and SheetName.
        /// Comparing each pair shows which value differs from what was read.
        /// </summary>
        private string originalComponentName = " ";
        private string originalSheetNumber = " ";
        private string originalSheetTitle = " ";
        private string originalSheetName = " ";
        /// <summary>
        /// These four fields carry the sheet custom properties of the same names.
        /// </summary>
        private string designCheckedBy = " ";
        private string designedBy = " ";
        private string drawingCheckedBy = " ";
        private string drawnBy = " ";

        /// <summary>
        /// Gets or sets the type of the error.
        /// </summary>
        /// <value>The type of the error.</value>
        public string ErrorType
        {
            get { return errorType; }
            set{errorType = value;}
        }
        /// <summary>
        /// Gets or sets the error message.
        /// </summary>
        /// <value>The error message.</value>
        public string ErrorMessage
        {
            get { return errorMessage; }
            set{errorMessage = value;}
        }

        /// <summary>
        /// Gets or sets the DST file path.
        /// </summary>
        /// <value>The DST file path.</value>
        public string DstFilePath
        {
            // Full path of the sheet set file the sheet was read from.
            get { return dstFilePath; }
            set{dstFilePath = value;}
        }

        /// <summary>
        /// Gets or sets the DWG file path.
        /// </summary>
        /// <value>The DWG file path.</value>
        public string DwgFilePath
        {
            get { return dwgFilePath; }
            set{dwgFilePath = value;}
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

        /// <summary>
        /// Gets or sets the name of the original component.
        /// </summary>
        /// <value>The name of the original component.</value>
        public string OriginalComponentName
        {
            // Holds the component name as read, before any change. The component name itself lives
            // in ComponentName.
            get { return originalComponentName; }
            set{originalComponentName = value;}
        }

        /// <summary>
        /// Gets or sets the name of the sheet.
        /// </summary>
        /// <value>The name of the sheet.</value>
        public string OriginalSheetName
        {
            get { return originalSheetName; }
            set{originalSheetName = value;}
        }

        /// <summary>
        /// Gets or sets the title of the sheet.
        /// </summary>
        /// <value>The title of the sheet.</value>
        public string OriginalSheetTitle
        {
            get { return originalSheetTitle; }
            set{originalSheetTitle = value;}
        }

        /// <summary>
        /// Gets or sets the original number of the sheet.
        /// </summary>
        /// <value>The original number of the sheet.</value>
        public string OriginalSheetNumber
        {
            get { return originalSheetNumber; }
            set{originalSheetNumber = value;}
        }

        /// <summary>
        /// Gets or sets the name of the component.
        /// </summary>
        /// <value>The name of the component.</value>
        public string ComponentName
        {
            get { return componentName; }
            set{componentName = value;}
        }

        /// <summary>
        /// Gets or sets the name of the sheet.
        /// </summary>
        /// <value>The name of the sheet.</value>
        public string SheetName
        {
            get { return sheetName; }
            set{sheetName = value;}
        }

        /// <summary>
        /// Gets or sets the title of the sheet.
        /// </summary>
        /// <value>The title of the sheet.</value>
        public string SheetTitle
        {
            get { return sheetTitle; }
            set{sheetTitle = value;}
        }

        /// <summary>
        /// Gets or sets the number of the sheet.
        /// </summary>
        /// <value>The number of the sheet.</value>
        public string SheetNumber
        {
            get { return sheetNumber; }
            set{sheetNumber = value;}
        }

        /// <summary>
        /// Gets or sets the description of the sheet.
        /// </summary>
        /// <value>The description of the sheet.</value>
        public string SheetDescription
        {
            get { return sheetDescription; }
            set{sheetDescription = value;}
        }

        /// <summary>
        /// Gets or sets the design checked by.
        /// </summary>
        /// <value>The design checked by.</value>
        public string DesignCheckedBy
        {
            get { return designCheckedBy; }
            set{designCheckedBy = value;}
        }

        /// <summary>
        /// Gets or sets the designed by.
        /// </summary>
        /// <value>The designed by.</value>
        public string DesignedBy
        {
            get { return designedBy; }
            set{designedBy = value;}
        }

        /// <summary>
        /// Gets or sets the drawing checked by.
        /// </summary>
        /// <value>The drawing checked by.</value>
        public string DrawingCheckedBy
        {
            get { return drawingCheckedBy; }
            set{drawingCheckedBy = value;}
        }

        /// <summary>
        /// Gets or sets the drawn by.
        /// </summary>
        /// <value>The drawn by.</value>
        public string DrawnBy
        {
            get { return drawnBy; }
            set{drawnBy = value;}
        }
    }
}
