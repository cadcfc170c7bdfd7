// Stand-in for the host's level table of a design file (Bentley.DgnPlatformNET.FileLevelCache), over the stand-in's
// DesignData levels.
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class FileLevelCache : LevelCache, System.IDisposable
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

        public LevelHandleCollection GetHandles()
        {
            return new LevelHandleCollection(design.Levels.Select(l => new LevelHandle(l)).ToList());
        }

        /// <summary>The number of the file's levels (the stand-in's files have no library levels to add).</summary>
        public uint GetLevelCount(bool includeLibraryLevels = false)
        {
            return (uint)design.Levels.Count;
        }

        /// <summary>Releases the cache (it holds nothing of its own).</summary>
        public void Dispose()
        {
        }

        public LevelHandle CreateLevel(string name)
        {
            return new LevelHandle(design.AddLevel(name));
        }

        /// <summary>The level holding the code, or an invalid handle when none does.</summary>
        public LevelHandle GetLevelByCode(LevelCode code, bool useDisplayName)
        {
            return new LevelHandle(design.Levels.FirstOrDefault(l => LevelDefinition.Of(l).Code == (int)code));
        }

        /// <summary>The stand-in's levels change in place; writing the cache leaves them as they are.</summary>
        public void Write()
        {
        }

        public LevelHandle GetLevel(LevelId levelId)
        {
            return new LevelHandle(design.Levels.FirstOrDefault(l => l.Id == levelId.Value));
        }
    }
}
