/*
 * NativeIndexBlock28 fixes 28 bytes behind a private int, with nothing exposed.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 28)]
[NativeCppClass]
internal struct NativeIndexBlock28
{
    // Fields
    private int data;
}
