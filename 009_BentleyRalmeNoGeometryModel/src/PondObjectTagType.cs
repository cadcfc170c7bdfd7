/*
 * Five tag kinds numbered 0 to 4; Bottom is the default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum PondObjectTagType
    {
        Bottom = 0,
        TopInner = 1,
        TopOuter = 2,
        BottomOuter = 3,
        Surface = 4,
    }
}
