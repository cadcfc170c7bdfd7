/*
 * Snap positions numbered 1 to 11, with None at zero and CivilAccudraw as the only negative value,
 * -1.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum SnapPositionType
    {
        CivilAccudraw = -1,
        None = 0,

        First = 1,
        Last = 2,
        MidPoint = 3,
        Center = 4,
        Origin = 5,
        Keypoint = 6,
        Tangent = 7,
        Perpendicular = 8,
        Bisector = 9,
        Nearest = 10,
        Intersection = 11
    }
}
