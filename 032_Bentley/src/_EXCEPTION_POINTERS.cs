/*
 * Declares _EXCEPTION_POINTERS as an opaque, sequential 16-byte native value type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 16)]
[NativeCppClass]
internal struct _EXCEPTION_POINTERS
{
    // Fields
    private long data;
}
