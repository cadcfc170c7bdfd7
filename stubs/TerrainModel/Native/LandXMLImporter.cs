// Stand-in for the terrain engine's native LandXMLImporter (Bentley.TerrainModel.LandXMLImporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct LandXMLImporter
    {
    }
}
