// Stand-in host key-in "level delete <name>": removes a level of the active file that no element is on.
using System.Linq;

namespace Bentley.Host.Keyins
{
    internal static class LevelDeleteKeyins
    {
        [HostKeyin("level delete")]
        private static void DeleteLevel(string unparsed)
        {
            LevelData level = HostRuntime.ActiveDesign?.FindLevel(FileKeyins.Unquote(unparsed));
            if (level == null) { HostRuntime.Print("Level not found: " + unparsed); return; }
            if (HostRuntime.ActiveDesign.UsedLevels().Contains(level)) { HostRuntime.Print("Level in use: " + level.Name); return; }
            HostRuntime.ActiveDesign.Levels.Remove(level);
            HostRuntime.Print("Level deleted: " + level.Name);
        }
    }
}
