/*
 * Three choices from 0 to 2; None is zero, and so the default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum LineTransitionGeometry
    {
        None = 0,
        Spiral = 1,
        CircularArc = 2
    }
}
