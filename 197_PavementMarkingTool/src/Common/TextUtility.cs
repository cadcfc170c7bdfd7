/*
 * Appends every text style name in the active design file to the caller's list, which is not
 * cleared, so repeated calls duplicate names.
 */
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;
namespace Common
{
    public static class TextUtility
    {
        public static void BuilldTextStyleList(ref List<string> styles)
        {
            foreach( TextStyle style in PavementMarkingTool.Program.microstation.ActiveDesignFile.TextStyles)
            {
                styles.Add(style.Name);
            }
        }
    }
}
