/*
 * Creates a 2D point entity from a DPoint3d coordinate.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.GeometryNET;

    public interface IPointEntity2dFactory
    {
        PointEntity2d CreatePointEntity2d(DPoint3d pointElement);
    }
}
