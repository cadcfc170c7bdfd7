/*
 * Four choices whose values skip 3, so each one equals the same-named MeshVolumeOption value.
 */
namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public enum TerrainVolumeOption
    {
        None = 0,
        Existing = 1,
        Design = 2,
        Subgrade = 4,
    }
}
