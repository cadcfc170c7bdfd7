/*
 * Fixes __std_exception_data at 16 bytes, with its contents kept private.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 16)]
[NativeCppClass]
internal struct __std_exception_data
{
    // Fields
    private long data;
}
