/*
 * Standard is an alias of Curve, so both compare equal at 1.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum FilletMethod
    {
        Curve = 1,
        NoCurve = 2,
        Loop = 3,
        Standard = Curve
    }
}
