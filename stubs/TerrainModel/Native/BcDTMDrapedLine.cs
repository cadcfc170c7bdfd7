// Stand-in for the terrain engine's native BcDTMDrapedLine (Bentley.TerrainModel.BcDTMDrapedLine): an opaque native object that the managed
// wrappers only point at.
namespace Bentley.TerrainModel
{
    public struct BcDTMDrapedLine
    {
        /// <summary>The native flag of a draped line's points (no managed code names a value).</summary>
        public enum DTMDrapedLineFlag
        {
            None = 0,
        }
    }
}
