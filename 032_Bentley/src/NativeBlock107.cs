/*
 * NativeBlock107 is a 107-byte native block with no accessible members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 107)]
[NativeCppClass]
internal struct NativeBlock107
{
    // Fields
    private long data;
}
