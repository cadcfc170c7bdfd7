/*
 * Reserves 38 bytes for an opaque native type with nothing exposed.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 38)]
[NativeCppClass]
internal struct NativeBlock38
{
    // Fields
    private long data;
}
