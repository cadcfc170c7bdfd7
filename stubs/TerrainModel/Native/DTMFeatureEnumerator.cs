// Stand-in for the terrain engine's native DTMFeatureEnumerator (Bentley.TerrainModel.DTMFeatureEnumerator): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct DTMFeatureEnumerator
    {
    }
}
