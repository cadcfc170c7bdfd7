// Stand-in for the terrain engine's native DTMFenceOption (Bentley.TerrainModel.DTMFenceOption): how features meet the
// fence of a browse. No managed code names a value.
namespace Bentley.TerrainModel
{
    public enum DTMFenceOption
    {
        None = 0,
    }
}
