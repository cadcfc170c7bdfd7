/*
 * Three choices numbered 1 to 3, with None at 1 rather than at zero.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ElementExtendOrTrimElementOption
    {
        None = 1,
        Back = 2,
        Length = 3
    }
}
