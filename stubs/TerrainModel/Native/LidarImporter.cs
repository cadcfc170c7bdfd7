// Stand-in for the terrain engine's native LidarImporter (Bentley.TerrainModel.LidarImporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct LidarImporter
    {
    }
}
