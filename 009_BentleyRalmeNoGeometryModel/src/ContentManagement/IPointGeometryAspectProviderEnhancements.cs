/*
 * Exposes a single read-write boolean, OverridePointCellsWithSharedCells, on implementers.
 */
namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public interface IPointGeometryAspectProviderEnhancements
    {
        bool OverridePointCellsWithSharedCells { get; set; }
    }
}
