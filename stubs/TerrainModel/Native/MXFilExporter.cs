// Stand-in for the terrain engine's native MXFilExporter (Bentley.TerrainModel.MXFilExporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct MXFilExporter
    {
    }
}
