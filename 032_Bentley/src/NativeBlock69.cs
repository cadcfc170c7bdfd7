/*
 * Opaque 69-byte native value type whose contents stay private.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 69)]
[NativeCppClass]
internal struct NativeBlock69
{
    // Fields
    private long data;
}
