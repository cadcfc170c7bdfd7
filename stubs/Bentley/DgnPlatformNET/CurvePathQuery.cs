// Stand-in for the host's element-to-curve query (Bentley.DgnPlatformNET.CurvePathQuery): the curve vector of an element's
// points (a region for a shape, an open path otherwise); null for an element without points.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public static class CurvePathQuery
    {
        public static CurveVector ElementToCurveVector(Elements.Element element)
        {
            if (element == null || element.Data.Points.Count == 0)
                return null;
            return Elements.DisplayableElement.PointsCurve(element.Data);
        }
    }
}
