namespace Bentley.InRoads.Sdk.Dtm
{
    /// <summary>
    /// Defines a enumerator of a Irx.Dtm.FileOptions value 
    /// </summary>
    public enum FileOptions
    {
        /// <summary>
        /// No duplicates.  The imported surface is unique.
        /// </summary>
        Unique,

        /// <summary>
        /// Imported surfaces are added to the active surface.  
        /// Duplicates are permitted.
        /// </summary>
        Append,

        /// <summary>
        /// Imported surface will replace the active surface (if present).
        /// Duplicates are permitted.
        /// </summary>
        Replace,
    }
}
