/*
 * Fixed 75-byte native block with nothing readable from managed code.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 75)]
[NativeCppClass]
internal struct NativeBlock75
{
    // Fields
    private long data;
}
