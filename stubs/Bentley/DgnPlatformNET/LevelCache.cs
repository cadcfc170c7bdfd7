// Stand-in for the host's level cache base (Bentley.DgnPlatformNET.LevelCache); FileLevelCache is the file's.
namespace Bentley.DgnPlatformNET
{
    public abstract class LevelCache
    {
        public abstract LevelHandle GetLevelByName(string name, bool useDisplayName);
    }
}
