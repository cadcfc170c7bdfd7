// Stand-in for the terrain engine's native BcDTMDrapedLine (Bentley.TerrainModel.BcDTMDrapedLine): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct BcDTMDrapedLine
    {
    }
}
