/*
 * Opaque native value type sized at 60 bytes, with nothing exposed.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 60)]
[NativeCppClass]
internal struct NativeBlock60
{
    // Fields
    private long data;
}
