/*
 * Declares a 115-byte opaque native type whose contents stay private.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 115)]
[NativeCppClass]
internal struct NativeBlock115
{
    // Fields
    private long data;
}
