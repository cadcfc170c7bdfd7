/*
 * NativeBlock97 reserves 97 opaque bytes with no accessible members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 97)]
[NativeCppClass]
internal struct NativeBlock97
{
    // Fields
    private long data;
}
