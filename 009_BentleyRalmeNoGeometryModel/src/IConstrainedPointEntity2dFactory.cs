/*
 * Both overloads create a constrained 2D point from a tag, an owner rule and a base element. One
 * overload takes a coordinate point with an extended-geometry flag, and the other takes a
 * LinearPoint.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.GeometryNET;

    public interface IConstrainedPointEntity2dFactory
    {
        ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d pointElement, bool useExtendedGeometry);

        ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, LinearPoint pntOn);
    }
}
