// Stand-in for the terrain engine's native TwelvedXMLImporter (Bentley.TerrainModel.TwelvedXMLImporter): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct TwelvedXMLImporter
    {
    }
}
