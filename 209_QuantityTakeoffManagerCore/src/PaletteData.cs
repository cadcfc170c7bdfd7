/*
 * Holds the option flags shared by the report palettes, all off by default, and the baseline
 * alignment, which starts null.
 */
namespace QuantityTakeoffManagerCore
{
    public class PaletteData
    {
        public bool IncludeEntityManagerObjects { get; set; } = false;
        public bool IncludeDrainageObjects { get; set; } = false;
        public bool IncludeNonAlignmentAssociatedObjects { get; set; } = false;
        public bool IncludeXrefFiles { get; set; } = false;
        public bool OutputUpperCase { get; set; } = false;
        public AlignmentData BaselineAlignmentData { get; set; }
    }
}
