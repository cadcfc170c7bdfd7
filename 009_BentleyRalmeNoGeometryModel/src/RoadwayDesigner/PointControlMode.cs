/*
 * Horizontal is 0, Vertical 1 and Both 2; the default is Horizontal.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public enum PointControlMode
    {
        Horizontal = 0,
        Vertical = 1,
        Both = 2,
    }
}
