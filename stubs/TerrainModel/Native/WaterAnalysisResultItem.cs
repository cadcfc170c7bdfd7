// Stand-in for the terrain engine's native WaterAnalysisResultItem (Bentley.TerrainModel.WaterAnalysisResultItem): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct WaterAnalysisResultItem
    {
    }
}
