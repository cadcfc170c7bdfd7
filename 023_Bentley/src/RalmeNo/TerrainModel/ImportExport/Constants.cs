/*
 * Holds the resource root name from which this namespace's localizable strings are looked up, as
 * one shared constant.
 */
using Bentley.TerrainModelNET;
using Bentley.GeoCoordinatesNET;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
{
    class Constants
    {
        public const string LOCALIZABLE_STRINGS_RESOURCES_ROOT = "Bentley.RalmeNo.TerrainModel.ImportExport.LocalizableStrings";
    }
}
