/*
 * Three drape choices numbered 1 to 3; zero is unnamed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum DTMDrapeOption
    {
        Triangles = 1,
        Breakline = 2,
        Interval = 3
    }
}
