namespace App.LinkedFiles.ExcelFile
{
    /// <summary>
    /// Border line types of a table cell
    /// </summary>
    public enum LineType
    {
        /// <summary>
        /// Dotted is zero, so it is also the default value of this type.
        /// </summary>
        Dotted = 0,
        Normal = 1,
        Bold = 2,
        None = 3,
    }
}
