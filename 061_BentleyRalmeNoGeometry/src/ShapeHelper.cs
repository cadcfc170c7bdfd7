/*
 * Declares a two-valued side enum and an interface for uniting two point-array shapes.
 */
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Geometry
{
    public enum Side : int { Left = -1, Right = 1 };

    public interface IShapeHelper
    {
        DPoint3d[][] Union(DPoint3d[] shape1, DPoint3d[] shape2);
    }
}
