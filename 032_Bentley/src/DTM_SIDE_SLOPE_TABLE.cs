/*
 * Gives DTM_SIDE_SLOPE_TABLE a fixed 280-byte opaque native layout.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 280)]
[NativeCppClass]
internal struct DTM_SIDE_SLOPE_TABLE
{
    // Fields
    private long data;
}
