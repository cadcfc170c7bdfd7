/*
 * Reserves 56 sequential bytes for an opaque native C++ type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 56)]
[NativeCppClass]
internal struct NativeBlock56
{
    // Fields
    private long data;
}
