namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Adds error text to a plotted-sheet report row. Both messages start as empty strings rather
    /// than null, so an unset message reads as "".
    /// </summary>
    public class PlottedSheetsErrorReportData : PlottedSheetsReportData
    {
        private string errorMessage = "";
        private string messageString = "";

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
        /// Gets or sets the message string.
        /// </summary>
        /// <value>The message string.</value>
        public string MessageString
        {
            get { return messageString; }
            set{messageString = value;}
        }
    }
}
