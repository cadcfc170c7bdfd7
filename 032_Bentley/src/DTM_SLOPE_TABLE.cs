/*
 * DTM_SLOPE_TABLE is a 24-byte opaque block whose first field is a double.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 24)]
[NativeCppClass]
internal struct DTM_SLOPE_TABLE
{
    // Fields
    private double data;
}
