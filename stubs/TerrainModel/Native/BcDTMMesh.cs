// Stand-in for the terrain engine's native BcDTMMesh (Bentley.TerrainModel.BcDTMMesh): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct BcDTMMesh
    {
    }
}
