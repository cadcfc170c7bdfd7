/*
 * Opaque 96-byte native layout for DTM_CROSSING_FEATURE_ERROR; it has no accessible members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 96)]
[NativeCppClass]
internal struct DTM_CROSSING_FEATURE_ERROR
{
    // Fields
    private long data;
}
