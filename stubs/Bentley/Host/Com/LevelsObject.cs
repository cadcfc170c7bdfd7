// Stand-in for the host's COM level table: the levels of a stand-in design file, found by name (or number).
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class LevelsObject : Levels, global::MicroStationDGN.Levels
    {
        private readonly DesignData design;

        internal LevelsObject(DesignData design)
        {
            this.design = design;
        }

        public Level Item(string NameOrCode)
        {
            Level level = Find(NameOrCode);
            if (level == null)
                throw new System.ArgumentException("Level " + NameOrCode + " not found");
            return level;
        }

        [System.Runtime.CompilerServices.IndexerName("_Default")]
        public Level this[object NameOrCode]
        {
            get { return Item(System.Convert.ToString(NameOrCode)); }
        }

        public Level Find(object NameOrCode, Level LevelAfter = null)
        {
            return NameOrCode == null ? null : Find(System.Convert.ToString(NameOrCode, System.Globalization.CultureInfo.InvariantCulture), LevelAfter);
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return design.Levels.Select(l => (Level)new LevelObject(l, design)).GetEnumerator();
        }

        /// <summary>
        /// LevelAfter is ignored here, so the first match is always returned; in MicroStation the
        /// search starts after the given level.
        /// </summary>
        public Level Find(string NameOrCode, Level LevelAfter = null)
        {
            LevelData level = design.FindLevel(NameOrCode) ?? design.Levels.Find(l => l.Id.ToString() == NameOrCode);
            return level == null ? null : new LevelObject(level, design);
        }

        public Level FindByNumber(int LevelNumber)
        {
            LevelData level = design.Levels.Find(l => l.Id == LevelNumber);
            return level == null ? null : new LevelObject(level, design);
        }

        public int Count
        {
            get { return design.Levels.Count; }
        }

        /// <summary>
        /// Does nothing in this stub, whereas in MicroStation Rewrite writes the level table's
        /// pending changes to the design file.
        /// </summary>
        public void Rewrite()
        {
        }
    }
}
