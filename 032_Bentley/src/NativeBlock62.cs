/*
 * Declares a 62-byte opaque native block with one private field.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 62)]
[NativeCppClass]
internal struct NativeBlock62
{
    // Fields
    private long data;
}
