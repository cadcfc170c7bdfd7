// Stand-in for the civil engine's native BcCurveConstructionFromAnyToPoint (Bentley.Cif.LinearGeometry): an opaque native object that the managed
// complex constructions point at; its members are native and declared without bodies.
namespace Bentley.Cif.LinearGeometry
{
    public struct BcCurveConstructionFromAnyToPoint
    {
        /// <summary>The native arc construction method; the managed ArcConstructionType is cast to it by value.</summary>
        public enum BcCurveConstructionMethod
        {
            None = 0,
        }
    }
}
