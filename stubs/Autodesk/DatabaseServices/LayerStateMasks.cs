// Stand-in for Autodesk.AutoCAD.DatabaseServices.LayerStateMasks: the layer properties a layer state keeps.
using System;

namespace Autodesk.AutoCAD.DatabaseServices
{
    [Flags]
    public enum LayerStateMasks
    {
        None = 0,
        On = 1,
        Frozen = 2,
        Locked = 4,
        Plot = 8,
        NewViewport = 16,
        Color = 32,
        LineType = 64,
        LineWeight = 128,
        PlotStyle = 256,
        CurrentViewport = 512,
        Transparency = 1024,
        All = 0xFFFF,
    }
}
