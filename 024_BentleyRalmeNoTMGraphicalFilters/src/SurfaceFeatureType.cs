/*
 * Lists surface feature kinds as enum members with fixed integer values.
 */
namespace Bentley.RalmeNo.TMGraphicalFiltersModel
{
  public enum SurfaceFeatureType
  {
    Boundary,
    BreakLine,
    SoftBreakLine,
    /// <summary>
    /// Value 3 is skipped, so Void through Point follow as 5 to 9.
    /// </summary>
    Contour = 4,
    Void,
    Hole,
    Island,
    DrapeVoid,
    Point,
    DrapeBoundary = 28,
    BreakVoid = 25,
    GraphicBreakline = 13,
  }
}
