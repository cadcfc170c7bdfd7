/*
 * Gathers the cell and item type settings for a drainage point, each copied from Settings.Default
 * when an instance is built; only the cell scale is fixed at 1.
 */
using BrareLor.Properties;

namespace BrareLor {
    public class DrainagePointApplicationData {
        public string CellName = Settings.Default.Cell;
        public string CellLevel = Settings.Default.CellLevel;
        public string CellLibrary = Settings.Default.CellLibrary;
        public double CellScale = 1;
        public string ItemType = Settings.Default.ItemType;
        public string ItemTypeLibrary = Settings.Default.ItemTypeLibrary;
    }
}
