/*
 * Declares docking enums: AllowedBorders and AllowedDockLocation are bit flags that can be
 * OR-combined, while DockLocation names one position by sequential values 1 through 5 rather than
 * by bit values.
 */
using System;
using System.Windows.Forms;

namespace SheetSetOrganizer
{
    [System.Flags]
    public enum AllowedBorders : int
    {
        None = 0x0,
        Top = 0x1,
        Left = 0x2,
        Bottom = 0x4,
        Right = 0x8,
        All = Top | Left | Bottom | Right
    }

    [System.Flags]
    public enum AllowedDockLocation : byte
    {
        Top = 0x1,
        Left = 0x2,
        Bottom = 0x4,
        Right = 0x8,
        Floating = 0x10
    }

    public enum DockLocation : byte
    {
        Top = 1,
        Left,
        Bottom,
        Right,
        Floating
    }
}
