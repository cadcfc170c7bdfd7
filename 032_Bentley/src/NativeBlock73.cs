/*
 * NativeBlock73 reserves 73 bytes for an opaque native C++ type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 73)]
[NativeCppClass]
internal struct NativeBlock73
{
    // Fields
    private long data;
}
