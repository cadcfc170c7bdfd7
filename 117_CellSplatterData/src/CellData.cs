/*
 * Holds a cell's name, description and library path, set directly or through the constructor.
 */
namespace CellSplatterData
{
    public class CellData
    {
        public string CellName { get; set; } = "";
        public string CellDescription { get; set; } = "";
        public string CellLibraryPath { get; set; } = "";

        public CellData() { }
        public CellData(string cellName, string cellDescription, string cellLibraryPath)
        {
            // Stored unchecked; a null argument replaces the empty default.
            CellName = cellName;
            CellDescription = cellDescription;
            CellLibraryPath = cellLibraryPath;
        }
    }
}
