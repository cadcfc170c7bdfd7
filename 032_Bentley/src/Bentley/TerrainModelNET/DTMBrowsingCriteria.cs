namespace Bentley.TerrainModelNET
{
    using Bentley.GeometryNET;

    /// <summary>
    /// What a browse of the triangulation visits: an optional fence of points to stay inside (all of the
    /// model when empty) and how many features at most each call to the delegate brings (0: no limit).
    /// </summary>
    public class DTMBrowsingCriteria
    {
        public DPoint3d[] FencePoints { get; set; }

        public int MaxFeatures { get; set; }
    }

    /// <summary>
    /// Criteria for browsing the triangles of a triangulated DTM.
    /// </summary>
    public class TrianglesBrowsingCriteria : DTMBrowsingCriteria
    {
    }

    /// <summary>
    /// Criteria for browsing the triangle edges of a triangulated DTM.
    /// </summary>
    public class TriangleEdgesBrowsingCriteria : DTMBrowsingCriteria
    {
    }
}
