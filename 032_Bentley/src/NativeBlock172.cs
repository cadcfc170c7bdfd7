/*
 * NativeBlock172 fixes a 172-byte native layout with no visible members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 172)]
[NativeCppClass]
internal struct NativeBlock172
{
    // Fields
    private long data;
}
