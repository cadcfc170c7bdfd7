// Stand-in for the civil engine's native IBcLinearElClosedPrimitive (Bentley.Cif.LinearGeometry): an opaque native object that the managed
// geometry wrappers only point at.
namespace Bentley.Cif.LinearGeometry
{
    public struct IBcLinearElClosedPrimitive
    {
    }
}
