// Stand-in for the civil engine's native regression element IEndElement
// (Bentley.Cif.LinearGeometry.Regression.Horizontal.IEndElement): an opaque native object the managed wrapper points at.
namespace Bentley.Cif.LinearGeometry.Regression.Horizontal
{
    public struct IEndElement
    {
    }
}
