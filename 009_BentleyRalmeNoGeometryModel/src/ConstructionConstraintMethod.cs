/*
 * Six constraint choices numbered 1 to 6; the default zero is unnamed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ConstructionConstraintMethod
    {
        Point = 1,
        TangentPoint = 2,
        PerpPoint = 3,
        Tangent = 4,
        Perpendicular = 5,
        Direction = 6
    }
}
