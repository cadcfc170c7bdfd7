/*
 * Five choices from 0 to 4, with None as the zero default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ArcTransitionCurveAllowedGeometry
    {
        None = 0,
        Spiral = 1,
        DoubleSpiral = 2,
        CircularArc = 3,
        ArcRatio = 4,
    }
}
