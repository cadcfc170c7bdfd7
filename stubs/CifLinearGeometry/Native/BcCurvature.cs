// Stand-in for the civil engine's native BcCurvature (Bentley.Cif.LinearGeometry): an opaque native object that the managed
// geometry wrappers only point at.
namespace Bentley.Cif.LinearGeometry
{
    public struct BcCurvature
    {
        /// <summary>The native bend direction of a curvature.</summary>
        public enum Bend
        {
            None = 0,
            Left,
            Right,
        }
    }
}
