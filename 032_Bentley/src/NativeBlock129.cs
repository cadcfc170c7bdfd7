/*
 * NativeBlock129 reserves 129 opaque bytes for a native C++ type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 129)]
[NativeCppClass]
internal struct NativeBlock129
{
    // Fields
    private long data;
}
