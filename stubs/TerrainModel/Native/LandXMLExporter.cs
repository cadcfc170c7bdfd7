// Stand-in for the terrain engine's native LandXMLExporter (Bentley.TerrainModel.LandXMLExporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct LandXMLExporter
    {
    }
}
