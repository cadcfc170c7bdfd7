/*
 * Gives the native BC_DTM_OBJ type a fixed, opaque 12688-byte managed layout.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 12688)]
[NativeCppClass]
internal struct BC_DTM_OBJ
{
    // Fields
    private long data;
}
