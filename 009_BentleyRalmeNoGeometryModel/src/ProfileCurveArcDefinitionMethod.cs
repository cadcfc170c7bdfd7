/*
 * Four arc definition choices numbered 1 to 4; zero is unnamed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ProfileCurveArcDefinitionMethod
    {
        DeltaX = 1,
        Point = 2,
        Length = 3,
        TangencyPoint = 4,
    }
}
