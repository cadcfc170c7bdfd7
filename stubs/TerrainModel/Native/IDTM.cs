// Stand-in for the terrain engine's native IDTM (Bentley.TerrainModel.IDTM): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct IDTM
    {
    }
}
