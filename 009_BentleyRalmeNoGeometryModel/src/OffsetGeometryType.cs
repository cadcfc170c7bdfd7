/*
 * BaseGeometryOnly is zero, so an unset value selects it.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum OffsetGeometryType
    {
        BaseGeometryOnly = 0,
        IntervalExtendedGeometry = 1
    }
}
