/*
 * Creates a 3D point entity from a DPoint3d coordinate.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.GeometryNET;

    public interface IPointEntity3dFactory
    {
        PointEntity3d CreatePointEntity3d(DPoint3d pointElement);
    }
}
