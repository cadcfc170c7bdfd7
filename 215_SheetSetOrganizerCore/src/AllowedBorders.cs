/*
 * Bit flags for the sides of a border that are allowed; All combines the four.
 */
using System;

namespace SheetSetOrganizerCore
{
    [Flags]
    public enum AllowedBorders
    {
        None=0,
        Top=1,
        Left=2,
        Bottom=4,
        Right=8,
        All=15
    }
}
