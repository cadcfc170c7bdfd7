/*
 * NativeRecord20 reserves 20 sequential bytes with no accessible members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 20)]
[NativeCppClass]
internal struct NativeRecord20
{
    // Fields
    private int data;
}
