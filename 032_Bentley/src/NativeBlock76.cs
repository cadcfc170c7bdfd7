/*
 * NativeBlock76 is an opaque, sequential 76-byte native value type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 76)]
[NativeCppClass]
internal struct NativeBlock76
{
    // Fields
    private long data;
}
