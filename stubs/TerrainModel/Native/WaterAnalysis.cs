// Stand-in for the terrain engine's native WaterAnalysis (Bentley.TerrainModel.WaterAnalysis): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct WaterAnalysis
    {
    }
}
