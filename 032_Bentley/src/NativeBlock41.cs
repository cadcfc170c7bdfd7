/*
 * Declares a 41-byte native value type whose contents are hidden.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 41)]
[NativeCppClass]
internal struct NativeBlock41
{
    // Fields
    private long data;
}
