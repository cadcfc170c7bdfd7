/*
 * NativeBlock44 reserves 44 opaque bytes for a native C++ type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 44)]
[NativeCppClass]
internal struct NativeBlock44
{
    // Fields
    private long data;
}
