// Stand-in for the terrain engine's native InroadsImporter (Bentley.TerrainModel.InroadsImporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct InroadsImporter
    {
    }
}
