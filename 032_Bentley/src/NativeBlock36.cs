/*
 * NativeBlock36 is a 36-byte opaque native block, laid out sequentially.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 36)]
[NativeCppClass]
internal struct NativeBlock36
{
    // Fields
    private long data;
}
