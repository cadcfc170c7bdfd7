namespace App.LinkedFiles.ExcelFile
{
    /// <summary>
    /// Text alignment within a table cell
    /// </summary>
    public enum TextAlign
    {
        /// <summary>
        /// Left is zero and so the default; Top and Bottom share the enum with the horizontal
        /// values.
        /// </summary>
        Left = 0,
        Right = 1,
        Center = 2,
        Top = 3,
        Bottom = 4,
    }
}
