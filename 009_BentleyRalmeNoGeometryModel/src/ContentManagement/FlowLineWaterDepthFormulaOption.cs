/*
 * Two formula choices; Gallaway is zero, so it is the default.
 */
namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public enum FlowLineWaterDepthFormulaOption
    {
          Gallaway = 0,
          RRL      = 1
    }
}
