/*
 * Reserves 8 opaque bytes for the native IUnknown type, with no members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 8)]
[NativeCppClass]
internal struct IUnknown
{
    // Fields
    private long data;
}
