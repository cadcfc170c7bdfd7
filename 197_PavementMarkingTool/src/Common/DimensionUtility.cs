/*
 * Appends the name of each dimension style in the active design file to the caller's list, which
 * is not cleared first.
 */
namespace Common;

using Bentley.Interop.MicroStationDGN;
using PavementMarkingTool;
using System.Collections.Generic;

public static class DimensionUtility
{
    public static void BuildLabelStyleList(ref List<string> styles)
    {
        foreach (DimensionStyle ds in Program.microstation.ActiveDesignFile.DimensionStyles)
        {
            styles.Add(ds.Name);
        }
    }
}
