// Stand-in for the host's active settings: the active cell, scale and angle (degrees), the attached cell library (a
// design file of the stand-in's format whose models are the cells), the level filter, the fence and the active text style.
namespace Bentley.Host
{
    public static class ActiveSettings
    {
        public static string CellName { get; set; } = string.Empty;
        public static double Scale { get; set; } = 1;
        public static double Angle { get; set; }
        public static string CellLibrary { get; set; }
        /// <summary>The active text style's name.</summary>
        public static string TextStyleName { get; set; } = string.Empty;
        /// <summary>The level filter of the level display ("all levels" when none is set).</summary>
        public static string LevelFilter { get; set; } = "all levels";
        /// <summary>A copy of the closed element the fence was defined by (a shape or a full ellipse), or null.</summary>
        public static ElementData Fence { get; set; }

        public static void Reset()
        {
            CellName = string.Empty;
            Scale = 1;
            Angle = 0;
            CellLibrary = null;
            TextStyleName = string.Empty;
            LevelFilter = "all levels";
            Fence = null;
        }
    }
}
