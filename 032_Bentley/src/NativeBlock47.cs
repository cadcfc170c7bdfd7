/*
 * NativeBlock47 is an opaque 47-byte sequential native value type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 47)]
[NativeCppClass]
internal struct NativeBlock47
{
    // Fields
    private long data;
}
