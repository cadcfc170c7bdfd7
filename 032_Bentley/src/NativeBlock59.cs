/*
 * NativeBlock59 is a fixed 59-byte block with no accessible members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 59)]
[NativeCppClass]
internal struct NativeBlock59
{
    // Fields
    private long data;
}
