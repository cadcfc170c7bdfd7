using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The values an incremental surface clipper's ClippingStatus (an int: the status of its last clip's surface result)
    /// is compared with.
    /// </summary>
    public static class IncrementalSurfaceClippingStatus
    {
        /// <summary>The clip left nothing of the surface (its result came back with no surface).</summary>
        public const int NullClipping = (int)SurfaceElementResult.SurfaceHelperResult.NoResult;
    }
}
