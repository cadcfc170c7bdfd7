// Stand-in for the civil engine's native regression element IFirstElement
// (Bentley.Cif.LinearGeometry.Regression.Horizontal.IFirstElement): an opaque native object the managed wrapper points at.
namespace Bentley.Cif.LinearGeometry.Regression.Horizontal
{
    public struct IFirstElement
    {
    }
}
