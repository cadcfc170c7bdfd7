/*
 * Opaque native value type fixed at 105 bytes, with nothing exposed.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 105)]
[NativeCppClass]
internal struct NativeBlock105
{
    // Fields
    private long data;
}
