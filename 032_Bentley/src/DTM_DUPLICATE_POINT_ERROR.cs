/*
 * DTM_DUPLICATE_POINT_ERROR reserves 48 sequential bytes, readable only from native code.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 48)]
[NativeCppClass]
internal struct DTM_DUPLICATE_POINT_ERROR
{
    // Fields
    private long data;
}
