/*
 * Three element kinds numbered 1 to 3; zero is unnamed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ProfileElementType
    {
        Line = 1,
        CircularArc = 2,
        Parabola = 3
    }
}
