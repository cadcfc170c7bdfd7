/*
 * None is zero, Existing one and Design two; an unset value means None.
 */
namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    public enum SightLineIntersectionType
    {
        None = 0,
        Existing = 1,
        Design = 2
    }
}
