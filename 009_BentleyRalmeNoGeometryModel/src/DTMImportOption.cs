/*
 * The 3 of ImportBoth equals ImportTerrain 1 combined with ImportFeatures 2 by bitwise or.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum DTMImportOption
    {
        ImportTerrain = 1,
        ImportFeatures = 2,
        ImportBoth = 3,
    }
}
