/*
 * Byte-sized bit flags for the allowed dock sides plus floating, combinable with OR.
 */
using System;

namespace SheetSetOrganizerCore
{
    [Flags]
    public enum AllowedDockLocation : byte
    {
        Top=1,
        Left=2,
        Bottom=4,
        Right=8,
        Floating=16
    }
}
