/*
 * Alignment choices carried by each cell and passed to the virtual DrawText overload while a table
 * is drawn.
 */
namespace TRNSport
{
    enum TextAlignment
    {
        Left,
        Middle,
        Right,
        RightBottom,
        LeftBottom

    }
}
