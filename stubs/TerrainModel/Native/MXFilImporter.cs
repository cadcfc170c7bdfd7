// Stand-in for the terrain engine's native MXFilImporter (Bentley.TerrainModel.MXFilImporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct MXFilImporter
    {
    }
}
