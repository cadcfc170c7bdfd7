// Stand-in for the civil engine's native regression element IMidElement
// (Bentley.Cif.LinearGeometry.Regression.Horizontal.IMidElement): an opaque native object the managed wrapper points at.
namespace Bentley.Cif.LinearGeometry.Regression.Horizontal
{
    public struct IMidElement
    {
    }
}
