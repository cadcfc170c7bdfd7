/*
 * Ten control types numbered 0 to 9 without gaps, each prefixed HVControl; HVControlNone is zero
 * and so the value of an unset field.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public enum PointControlType
    {
        HVControlNone = 0,
        HVControlAlignment = 1,
        HVControlAlignment3d = 2,
        HVControlCorridorPoint = 3,
        HVControlSuper = 4,
        HVControlVerticalDifference = 5,
        HVControlElevationGrade = 6,
        HVControlCant = 7,
        HVControlStyle = 8,
        HVControlDescription = 9,
    }
}
