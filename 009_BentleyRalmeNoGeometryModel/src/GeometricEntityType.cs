/*
 * Entity kinds numbered 0 to 7; All is zero, so an unset value means All.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum GeometricEntityType
    {
        All = 0,
        Point = 1,
        Linear = 2,
        Surface = 3,
        ProfileLinear = 4,
        Corridor = 5,
        DTMMeshComponent = 6,
        SUDANode = 7,
    }
}
