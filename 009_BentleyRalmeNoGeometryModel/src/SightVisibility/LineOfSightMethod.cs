/*
 * SingleLine is zero and Radial is one; the default is SingleLine.
 */
namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    public enum LineOfSightMethod
    {
       SingleLine = 0,
       Radial = 1
    }
}
