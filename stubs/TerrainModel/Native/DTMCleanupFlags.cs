// Stand-in for the terrain engine's native clean-up choices (Bentley.TerrainModel.DTMCleanupFlags), combined as flags.
namespace Bentley.TerrainModel
{
    [System.Flags]
    public enum DTMCleanupFlags
    {
        None = 0,
        TinErrors = 1,
        DuplicatePoints = 2,
    }
}
