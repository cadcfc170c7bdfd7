/*
 * Fixed 45-byte native block with no accessible members or methods.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 45)]
[NativeCppClass]
internal struct NativeBlock45
{
    // Fields
    private long data;
}
