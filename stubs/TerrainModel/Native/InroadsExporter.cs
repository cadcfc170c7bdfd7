// Stand-in for the terrain engine's native InroadsExporter (Bentley.TerrainModel.InroadsExporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct InroadsExporter
    {
    }
}
