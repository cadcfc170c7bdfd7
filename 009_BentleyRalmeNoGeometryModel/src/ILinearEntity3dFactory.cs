/*
 * Creates a 3D linear entity from a profiled LinearElement.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry;

    public interface ILinearEntity3dFactory
    {
        LinearEntity3d CreateLinearEntity3d(LinearElement profiledElement);
    }
}
