// Stand-in for the terrain engine's native BcDTM (Bentley.TerrainModel.BcDTM): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct BcDTM
    {
    }
}
