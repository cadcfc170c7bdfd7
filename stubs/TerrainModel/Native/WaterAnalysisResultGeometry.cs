// Stand-in for the terrain engine's native WaterAnalysisResultGeometry (Bentley.TerrainModel.WaterAnalysisResultGeometry): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct WaterAnalysisResultGeometry
    {
    }
}
