/*
 * MinOverlay is zero and MinMilling is one; the default is MinOverlay.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public enum OverlayOrMillingMode
    {
        MinOverlay = 0,
        MinMilling = 1,
    }
}
