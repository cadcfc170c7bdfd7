/*
 * Four choices from 0 to 3; unlike ArcTransitionCurveAllowedGeometry, CircularArc is 2 and
 * ArcRatio is 3 here.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum FilletTransitionGeometry
    {
        None = 0,
        Spiral = 1,
        CircularArc = 2,
        ArcRatio = 3,
    }
}
