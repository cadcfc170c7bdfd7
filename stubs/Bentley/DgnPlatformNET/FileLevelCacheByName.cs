// Stand-in for the host's file level cache lookup by name without the display-name flag (Bentley.DgnPlatformNET), for
// 197_PavementMarkingTool: the level of that name (the name, not the display name).
namespace Bentley.DgnPlatformNET
{
    public static class FileLevelCacheByName
    {
        public static LevelHandle GetLevelByName(this FileLevelCache cache, string name)
        {
            return cache.GetLevelByName(name, false);
        }
    }
}
