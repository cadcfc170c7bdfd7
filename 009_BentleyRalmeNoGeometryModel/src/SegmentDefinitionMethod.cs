/*
 * Tangent and Perpendicular repeat the values 3 and 4, aliasing TangencyPoint and
 * PerpendicularPoint.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum SegmentDefinitionMethod
    {
        Point = 1,
        Distance = 2,
        TangencyPoint = 3,
        PerpendicularPoint = 4,
        Tangent = 3,
        Perpendicular = 4,
    }
}
