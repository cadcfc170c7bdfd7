/*
 * Pairs a surfName string with an isReverse boolean.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public struct SlopeInfo
    {
          public string surfName;
          public bool   isReverse;
    }
}
