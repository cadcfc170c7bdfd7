/*
 * Returns the SnapPositionType for a given point entry.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public interface IPointEntrySnapMode
    {
        SnapPositionType GetSnapMode(PointEntry pointEntry);
    }
}
