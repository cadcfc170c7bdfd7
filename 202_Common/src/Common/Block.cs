using Common.AECObjects;
using PlaceBlockGroup.Properties;
using System;
using System.IO;
using System.Linq;

namespace Common
{
    /// <summary>
    /// Block refers to the cell/block/feature to place.
    /// </summary>
    [Serializable]
    public class Block
    {
        /// <summary>
        /// Spec book pay item number. Must be unique.
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// Short title to represent this item. Usually the cell name minus the MOT part. For example, LESA etc.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Pay item small description
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Full path to the cell library. This library contains this cells definition
        /// </summary>
        public string LibraryFilePath { get; set; }

        /// <summary>
        /// Dgn Level to place this cell on. If left blank, current active level or the level the cell was created on will be used.
        /// If the active level is VTCLMONU and cell's level is SIGN, then the cell will be placed on SIGN.
        /// If the cell's level is set as $LEVEL$, the placed cell's level will adopt the active level.
        /// </summary>
        public string Level { get; set; }

        /// <summary>
        /// PayItem associated with this block.
        /// </summary>
        public PayItem payitem { get; set; }

        /// <summary>
        /// Filled from the AEC merge reference; "EA" when the item is not found there.
        /// </summary>
        public string UnitOfMeasure { get; set; }

        /// <summary>
        /// Static, so every new Block(alignmentname) overwrites the one value shared by all blocks.
        /// </summary>
        private static string Alignmentname { get; set; }

        /// <summary>
        /// Empty constructor so that xml serialization is possible
        /// </summary>
        public Block()
        {
        }

        /// <summary>
        /// Sets the alignment name shared by all blocks, not a per-block value.
        /// </summary>
        public Block(string alignmentname)
        {
            Alignmentname = alignmentname;
        }

        /// <summary>
        /// Many features have the same payitem number (different cell but same pay item)
        /// When displayed in dropdown, pay item number will help user to distinguish
        /// the difference between two features
        /// </summary>
        public string BlockDisplayMember
        {
            // Shows Description, or Name when Description is blank, then the Id in brackets; for
            // example Description "Sign" with Id "700-1" gives "Sign (700-1)".
            get
            {
                var combo = string.Empty;

                if (!string.IsNullOrWhiteSpace(Description))
                {
                    combo = Description;
                }
                else
                {
                    combo = Name;
                }

                if (!string.IsNullOrWhiteSpace(Id))
                {
                    combo = combo + " (" + Id + ")";
                }

                return combo;
            }
        }

        /// <summary>
        /// This function takes the PayItem as input and returns the path to
        /// the PayItem's Polygon/Rectangle Cell Library
        /// </summary>
        /// <param name="payItem">The PayItem in question</param>
        /// <returns></returns>
        public static String GetCellLibraryPath(PayItem payItem)
        {
            // If the PayItem does not have a Block/Library associated with it, return an empty path
            // ex. 470-1430 Structure in pi-database
            if (string.IsNullOrWhiteSpace(payItem.attributes.BlockLibrary))
                return string.Empty;

            // Without MS_CELL defined, no library is searched and the result is empty.
            if (Bentley.DgnPlatformNET.ConfigurationManager.IsVariableDefined("MS_CELL"))
            {
                // A .dwg library name is mapped to the .cel file of the same name.
                var libraryNameCell = payItem.attributes.BlockLibrary.Replace(".dwg", ".cel");

                // getting the values that are assigned by the "MS_CELL" variable (splitting by ';' because these values are separated by semicolons)
                var msCellValuesArray = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("MS_CELL").Split(';');

                // looping through each of the MS_CELL values
                foreach (var libraryPath in msCellValuesArray)
                {
                    // if the value belonging to "MS_CELL" is a directory, then get the files
                    if (Directory.Exists(libraryPath))
                    {
                        // Only files directly in each MS_CELL directory are checked;
                        // subdirectories are not searched.
                        var currentMSCellLibrary = Directory.GetFiles(libraryPath);

                        // loop through these files contained in these directories defined by "MS_CELL"
                        foreach (var library in currentMSCellLibrary)
                        {
                            // file exists in MS_CELL path. So return that
                            if (library.ToLower().Contains(libraryNameCell.ToLower()))
                            {
                                // The path is built by plain concatenation, so it is only well
                                // formed when the MS_CELL entry ends with a separator.
                                return libraryPath + libraryNameCell;
                            }
                        }
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Copies the catalogue attributes into a new Block and resolves its library path and unit
        /// of measure.
        /// </summary>
        public static Block BuildPIBlock(PayItem payItem, string alignmentname)
        {
            return new Block(alignmentname)
            {
                payitem = payItem,
                Name = payItem.attributes.Block,
                LibraryFilePath = GetCellLibraryPath(payItem),
                Description = payItem.attributes.Description,
                Id = payItem.attributes.Id,
                Level = payItem.attributes.Layer,
                UnitOfMeasure = PayItemDBUtility.GetUnitOfMeasureFromAECMerge(payItem.attributes.Id)
            };
        }

        /// <summary>
        /// A blank Block whose string fields are empty rather than null, for use as a no-selection
        /// entry.
        /// </summary>
        public static Block CreateEmptyBlock(string alignmentname)
        {
            return new Block(alignmentname) { Id = string.Empty, Name = string.Empty, Description = string.Empty, UnitOfMeasure = string.Empty };
        }
    }
}
