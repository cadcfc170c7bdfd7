/*
 * Six arc definition choices numbered 1 to 6; a default zero matches none of them.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ArcDefinitionMethod
    {
        Direction = 1,
        Point = 2,
        SweepAngle = 3,
        Length = 4,
        TangencyPoint = 5,
        PerpendicularPoint = 6,
    }
}
