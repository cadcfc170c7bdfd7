// The active design file's levels by name (declared nowhere in 099; its callers set COM elements' levels from the
// level names the settings hold): the level of that name, or null when the file has none (the element keeps its own).
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    internal static class DrawingLevels
    {
        public static Level LevelFromName(string levelName)
        {
            if (string.IsNullOrWhiteSpace(levelName)) return null;
            return SignsApp.microstation.ActiveDesignFile.Levels.Find(levelName);
        }
    }
}
