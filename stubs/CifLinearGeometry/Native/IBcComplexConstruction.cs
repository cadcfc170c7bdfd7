// Stand-in for the civil engine's native IBcComplexConstruction (Bentley.Cif.LinearGeometry): an opaque native object that the managed
// complex constructions point at; its members are native and declared without bodies.
namespace Bentley.Cif.LinearGeometry
{
    public struct IBcComplexConstruction
    {
    }
}
