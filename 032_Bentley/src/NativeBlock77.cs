/*
 * Reserves 77 bytes behind a single private field, with no methods.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 77)]
[NativeCppClass]
internal struct NativeBlock77
{
    // Fields
    private long data;
}
