// Stand-in for the terrain engine's native TerrainImporter (Bentley.TerrainModel.TerrainImporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct TerrainImporter
    {
    }
}
