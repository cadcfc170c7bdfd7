// Stand-in for the host's level-cache status (Bentley.DgnPlatformNET.LevelCacheErrorCode) a level handle reports.
namespace Bentley.DgnPlatformNET
{
    public enum LevelCacheErrorCode
    {
        Success = 0,
        CannotFindLevel = 1,
    }
}
