/*
 * Four boolean methods from 0 to 3; Unite is the default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum SurfaceEntityBooleanMethod
    {
        Unite = 0,
        Intersect = 1,
        Difference = 2,
        Merge = 3,
    }
}
