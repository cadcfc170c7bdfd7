// Stand-in for the terrain engine's native WaterAnalysisResultPoint (Bentley.TerrainModel.WaterAnalysisResultPoint): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct WaterAnalysisResultPoint
    {
    }
}
