/*
 * Four spacing choices numbered 1 to 4; zero is unnamed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum EqualSpacePointAlongElementSpacingOption
    {
        NumberOfPoints = 1,
        Interval = 2,
        Even = 3,
        MaxInterval = 4
    }
}
