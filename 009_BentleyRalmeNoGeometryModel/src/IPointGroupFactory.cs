/*
 * Builds a PointGroup either from a raw coordinate array or from existing 3D point entities.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System.Collections.Generic;

    using Bentley.RalmeNo.Model;
    using Bentley.GeometryNET;

    public interface IPointGroupFactory
    {
        PointGroup CreatePointGroup(DPoint3d[] points);

        PointGroup CreatePointGroup(IEnumerable<PointEntity3d> pointEntities);
    }
}
