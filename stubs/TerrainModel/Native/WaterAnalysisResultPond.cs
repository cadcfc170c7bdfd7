// Stand-in for the terrain engine's native WaterAnalysisResultPond (Bentley.TerrainModel.WaterAnalysisResultPond): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct WaterAnalysisResultPond
    {
    }
}
