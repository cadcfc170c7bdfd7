// Stand-in for the host's level table of a design file (Bentley.DgnPlatformNET.FileLevelCache), over the stand-in's
// DesignData levels.
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class FileLevelCache : LevelCache
    {
        private readonly DesignData design;

        internal FileLevelCache(DesignData design)
        {
            this.design = design;
        }

        public override LevelHandle GetLevelByName(string name, bool useDisplayName)
        {
            return new LevelHandle(design.FindLevel(name));
        }

        public LevelHandle GetLevel(LevelId levelId)
        {
            return new LevelHandle(design.Levels.FirstOrDefault(l => l.Id == levelId.Value));
        }
    }
}
