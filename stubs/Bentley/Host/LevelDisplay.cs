// Stand-in for the host's per-view level display: which views a level is hidden in (a level shows in every view
// until it is turned off there).
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Bentley.Host
{
    public static class LevelDisplay
    {
        private static readonly ConditionalWeakTable<LevelData, HashSet<int>> hidden = new ConditionalWeakTable<LevelData, HashSet<int>>();

        public static bool IsDisplayed(LevelData level, int view)
        {
            return !hidden.GetOrCreateValue(level).Contains(view);
        }

        public static void SetDisplayed(LevelData level, int view, bool displayed)
        {
            if (displayed)
                hidden.GetOrCreateValue(level).Remove(view);
            else
                hidden.GetOrCreateValue(level).Add(view);
        }
    }
}
