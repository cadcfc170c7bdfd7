// Stand-in for the terrain engine's native DTMFeatureInfo (Bentley.TerrainModel.DTMFeatureInfo): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct DTMFeatureInfo
    {
    }
}
