// Stand-in for the terrain engine's native WaterAnalysisResultStream (Bentley.TerrainModel.WaterAnalysisResultStream): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct WaterAnalysisResultStream
    {
    }
}
