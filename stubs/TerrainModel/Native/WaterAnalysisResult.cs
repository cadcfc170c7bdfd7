// Stand-in for the terrain engine's native WaterAnalysisResult (Bentley.TerrainModel.WaterAnalysisResult): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct WaterAnalysisResult
    {
    }
}
