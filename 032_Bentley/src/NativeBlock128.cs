/*
 * Fixed 128-byte sequential native block with one private field.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 128)]
[NativeCppClass]
internal struct NativeBlock128
{
    // Fields
    private long data;
}
