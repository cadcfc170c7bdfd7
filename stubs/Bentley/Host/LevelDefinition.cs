// Stand-in for a level's definition in a design file (by-level colour, line style, weight, code, description, plot,
// overrides, display and freeze), kept beside the stand-in's LevelData.
using System.Runtime.CompilerServices;

namespace Bentley.Host
{
    public sealed class LevelDefinition
    {
        private static readonly ConditionalWeakTable<LevelData, LevelDefinition> definitions = new ConditionalWeakTable<LevelData, LevelDefinition>();

        public static LevelDefinition Of(LevelData level)
        {
            // A level's code starts as its id; the file's default level (id 64) has code 0.
            return definitions.GetValue(level, l => new LevelDefinition { Code = l.Id == 64 ? 0 : l.Id });
        }

        public int Code { get; set; }
        public uint Color { get; set; }
        public int LineStyle { get; set; }
        public uint Weight { get; set; }
        public string Description { get; set; } = string.Empty;
        public bool Plot { get; set; } = true;
        /// <summary>The level's own display (off hides it everywhere) and freeze.</summary>
        public bool Displayed { get; set; } = true;
        public bool Frozen { get; set; }
        public bool OverrideColorOn { get; set; }
        public bool OverrideLineStyleOn { get; set; }
        public bool OverrideWeightOn { get; set; }
        public bool OverrideMaterialOn { get; set; }
    }
}
