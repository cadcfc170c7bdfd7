/*
 * NativeBlock79 declares a 79-byte opaque native layout with no members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 79)]
[NativeCppClass]
internal struct NativeBlock79
{
    // Fields
    private long data;
}
