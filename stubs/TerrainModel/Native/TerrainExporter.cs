// Stand-in for the terrain engine's native TerrainExporter (Bentley.TerrainModel.TerrainExporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct TerrainExporter
    {
    }
}
