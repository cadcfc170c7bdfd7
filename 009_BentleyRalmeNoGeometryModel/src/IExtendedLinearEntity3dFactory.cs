/*
 * Adds to the base 3D factory an overload that also takes a civil-handler flag and a
 * geometry-ownership flag.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;

    public interface IExtendedLinearEntity3dFactory : ILinearEntity3dFactory
    {
        LinearEntity3d CreateLinearEntity3d(Bentley.RalmeNo.LinearGeometry.LinearElement profiledElement, bool requiresCivilHandler, bool takeGeometryOwnership);
    }
}
