/*
 * Left is zero, so an unset side reads as Left.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum OffsetSide
    {
        Left = 0,
        Right = 1,
    }
}
