// Stand-in for the terrain engine's native DTMMeshEnumerator (Bentley.TerrainModel.DTMMeshEnumerator): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct DTMMeshEnumerator
    {
    }
}
