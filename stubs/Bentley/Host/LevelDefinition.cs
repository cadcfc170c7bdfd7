// Stand-in for a level's definition in a design file (by-level colour, line style, weight, code, description, plot,
// overrides), kept beside the stand-in's LevelData.
using System.Runtime.CompilerServices;

namespace Bentley.Host
{
    public sealed class LevelDefinition
    {
        private static readonly ConditionalWeakTable<LevelData, LevelDefinition> definitions = new ConditionalWeakTable<LevelData, LevelDefinition>();

        public static LevelDefinition Of(LevelData level)
        {
            return definitions.GetValue(level, l => new LevelDefinition { Code = l.Id });
        }

        public int Code { get; set; }
        public uint Color { get; set; }
        public int LineStyle { get; set; }
        public uint Weight { get; set; }
        public string Description { get; set; } = string.Empty;
        public bool Plot { get; set; } = true;
        public bool OverrideColorOn { get; set; }
        public bool OverrideLineStyleOn { get; set; }
        public bool OverrideWeightOn { get; set; }
        public bool OverrideMaterialOn { get; set; }
    }
}
