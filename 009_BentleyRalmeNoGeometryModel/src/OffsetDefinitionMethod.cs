/*
 * Four offset choices from 0 to 3; SingleOffset is the zero default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum OffsetDefinitionMethod
    {
        SingleOffset = 0,
        VariableOffset = 1,
        OffsetAndRatio = 2,
        UnsignedSingleOffset = 3
    }
}
