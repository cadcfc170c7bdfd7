/*
 * Opaque 145-byte native value type; managed code cannot reach its contents.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 145)]
[NativeCppClass]
internal struct NativeBlock145
{
    // Fields
    private long data;
}
