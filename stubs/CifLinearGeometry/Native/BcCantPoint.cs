// Stand-in for the civil engine's native BcCantPoint (Bentley.Cif.LinearGeometry): an opaque native object that the managed
// geometry wrappers only point at.
namespace Bentley.Cif.LinearGeometry
{
    public struct BcCantPoint
    {
        // The native enumeration of the transition kind of a cant point (values passed through as the engine gives them).
        public enum TransitionType : int { }
    }
}
