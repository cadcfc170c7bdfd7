// Stand-in for the terrain engine's native BcDTMComplexLinearFeature (Bentley.TerrainModel.BcDTMComplexLinearFeature): an
// opaque native object that the managed wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct BcDTMComplexLinearFeature
    {
    }
}
