using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The user argument of a terrain trace (maximum ascent or descent): the terrain calls BrowseTrace for each traced
    /// feature and the helper keeps the points, in the order traced.
    /// </summary>
    internal class TraceUserArgHelper
    {
        public List<DPoint3d> points = new List<DPoint3d>();

        public static bool BrowseTrace(DTMDynamicFeatureInfo featureInfo, object oArg)
        {
            TraceUserArgHelper helper = (TraceUserArgHelper)oArg;
            if (featureInfo.FeaturePoints != null)
                helper.points.AddRange(featureInfo.FeaturePoints);
            return true;
        }
    }
}
