/*
 * ManagedBcDTMStream is fixed at 24 bytes, its layout hidden from managed code.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 24)]
[NativeCppClass]
internal struct ManagedBcDTMStream
{
    // Fields
    private long data;
}
