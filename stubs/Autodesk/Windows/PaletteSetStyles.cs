// Stand-in for Autodesk.AutoCAD.Windows.PaletteSetStyles: the buttons and menus a palette set window shows.
using System;

namespace Autodesk.AutoCAD.Windows
{
    [Flags]
    public enum PaletteSetStyles
    {
        NameEditable = 1,
        ShowPropertiesMenu = 2,
        ShowAutoHideButton = 4,
        ShowCloseButton = 8,
        Snappable = 16,
        ShowTabForSingle = 64,
        UsePaletteNameAsTitleForSingle = 128,
        SingleRowDock = 512,
        NoTitleBar = 32768,
        PauseAutoRollupForChildModalDialog = 65536,
        SingleColDock = 4096,
    }
}
