/*
 * Explicit values 0 to 9 name what a point control follows, so reordering the members leaves every
 * stored number unchanged.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// What a point control follows.
    /// </summary>
    public enum PointControlType
    {
        /// <summary>
        /// Zero, so a default value of this type reads as none.
        /// </summary>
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
