/*
 * The gapped values 1, 3, 7, 8 and 10 match the same-named ComplexSlopeStyle values.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum SelectiveSlopeStyle
    {
        Constant = 1,
        Linear = 3,
        ReverseBiquadratic = 7,
        ReverseCubic = 8,
        Extension = 10,
    }
}
