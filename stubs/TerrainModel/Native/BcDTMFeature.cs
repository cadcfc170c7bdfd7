// Stand-in for the terrain engine's native BcDTMFeature (Bentley.TerrainModel.BcDTMFeature): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct BcDTMFeature
    {
    }
}
