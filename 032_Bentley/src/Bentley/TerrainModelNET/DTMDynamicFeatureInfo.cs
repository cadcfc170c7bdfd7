namespace Bentley.TerrainModelNET
{
    using Bentley.GeometryNET;

    /// <summary>
    /// A feature computed from the triangulation (a triangle, an edge, a trace, a pond) with its points.
    /// </summary>
    public class DTMDynamicFeatureInfo
    {
        public DTMDynamicFeatureInfo(DTMDynamicFeatureType featureType, DPoint3d[] featurePoints)
        {
            FeatureType = featureType;
            FeaturePoints = featurePoints;
        }

        public DTMDynamicFeatureType FeatureType { get; }

        public DPoint3d[] FeaturePoints { get; }
    }

    /// <summary>
    /// Called for each dynamic feature found while browsing; returning false stops the browsing.
    /// </summary>
    public delegate bool DynamicFeaturesBrowsingDelegate(DTMDynamicFeatureInfo featureInfo, object oArg);
}
