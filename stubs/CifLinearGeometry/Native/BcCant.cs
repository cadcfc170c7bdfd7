// Stand-in for the civil engine's native BcCant (Bentley.Cif.LinearGeometry): an opaque native object that the managed
// geometry wrappers only point at.
namespace Bentley.Cif.LinearGeometry
{
    public struct BcCant
    {
        // The native enumeration of the axis a cant rotates about (values passed through as the engine gives them).
        public enum RotateAbout : int { }
    }
}
