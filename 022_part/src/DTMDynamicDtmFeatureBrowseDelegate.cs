using Bentley.GeometryNET;

namespace Bentley.RalmeNo.TerrainModel
{
    /// <summary>
    /// Called for each feature a dynamic browse finds, with its user tag, id and points; the module class holds it for
    /// the native callback in a GC handle.
    /// </summary>
    public delegate int DTMDynamicDtmFeatureBrowseDelegate(long userTag, long id, DPoint3d[] points);
}
