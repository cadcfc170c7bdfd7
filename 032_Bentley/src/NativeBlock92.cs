/*
 * Declares a 92-byte native value type with its contents hidden.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 92)]
[NativeCppClass]
internal struct NativeBlock92
{
    // Fields
    private long data;
}
