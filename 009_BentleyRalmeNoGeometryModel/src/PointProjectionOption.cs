/*
 * Two projection choices numbered 1 and 2; zero is unnamed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum PointProjectionOption
    {
        Radial = 1,
        Through = 2,
    }
}
