/*
 * Three choices from 0 to 2; an unset value reads as None.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ArcTransitionGeometry
    {
        None = 0,
        Spiral = 1,
        DoubleSpiral = 2,
    }
}
