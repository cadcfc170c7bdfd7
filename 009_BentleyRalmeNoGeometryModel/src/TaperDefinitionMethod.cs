/*
 * Four taper choices from 0 to 3; None is the zero default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum TaperDefinitionMethod
    {
        None = 0,
        LengthRatio = 1,
        LengthOffset = 2,
        OffsetRatio = 3
    }
}
