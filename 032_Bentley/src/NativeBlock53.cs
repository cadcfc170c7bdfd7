/*
 * NativeBlock53 declares a 53-byte native layout with its contents hidden.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 53)]
[NativeCppClass]
internal struct NativeBlock53
{
    // Fields
    private long data;
}
