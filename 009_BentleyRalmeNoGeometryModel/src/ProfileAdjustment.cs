/*
 * Three choices numbered 1 to 3, with None at 1 rather than at zero.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ProfileAdjustment
    {
        None = 1,
        Minimum = 2,
        Maximum = 3,
    }
}
