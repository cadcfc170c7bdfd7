/*
 * Exposes a single read-write double, Elevation.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public interface INonBreakingElevationAdjustment
    {
        double Elevation { get; set; }
    }
}
