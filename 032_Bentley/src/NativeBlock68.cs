/*
 * NativeBlock68 fixes 68 sequential bytes with no visible members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 68)]
[NativeCppClass]
internal struct NativeBlock68
{
    // Fields
    private long data;
}
