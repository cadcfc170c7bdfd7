/*
 * NativeBlock91 fixes 91 sequential bytes for a native C++ type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 91)]
[NativeCppClass]
internal struct NativeBlock91
{
    // Fields
    private long data;
}
