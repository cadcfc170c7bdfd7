/*
 * Pairs a cell library's name with its path, set directly or through the two-argument constructor.
 */
namespace CellSplatterData
{
    public class CellLibraryData
    {
        /// <summary>
        /// Defaults to empty, not null.
        /// </summary>
        public string CellLibraryName { get; set; } = "";
        public string CellLibraryPath { get; set; } = "";

        public CellLibraryData() { }
        public CellLibraryData(string cellLibraryName, string cellLibraryPath)
        {
            CellLibraryName = cellLibraryName;
            CellLibraryPath = cellLibraryPath;
        }
    }
}
