/*
 * Two-valued enums naming begin or end locations and left or right sides.
 */
namespace BoxCulvertBuilder
{
    public enum Location
    {
        Begin,
        End
    }

    public enum Side
    {
        Left,
        Right
    }
}
