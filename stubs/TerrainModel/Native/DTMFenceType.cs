// Stand-in for the terrain engine's native DTMFenceType (Bentley.TerrainModel.DTMFenceType): the kind of fence a
// feature browse is limited to. No managed code names a value.
namespace Bentley.TerrainModel
{
    public enum DTMFenceType
    {
        None = 0,
    }
}
