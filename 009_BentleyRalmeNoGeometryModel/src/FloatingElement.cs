/*
 * Four choices from 0 to 3, with None as the zero default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum FloatingElement
    {
        None = 0,
        BackCurve = 1,
        Curve = 2,
        AheadCurve = 3
    }
}
