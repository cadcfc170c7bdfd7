/*
 * Reserves 48 bytes for a native type that managed code cannot read.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 48)]
[NativeCppClass]
internal struct NativeBlock48
{
    // Fields
    private long data;
}
