/*
 * True is 1 and False is 2, so zero matches neither.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ReverseSolution
    {
        True = 1,
        False = 2,
    }
}
