/*
 * Opaque 85-byte native block that managed code cannot read into.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 85)]
[NativeCppClass]
internal struct NativeBlock85
{
    // Fields
    private long data;
}
