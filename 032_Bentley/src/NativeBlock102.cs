/*
 * NativeBlock102 reserves 102 sequential bytes behind a single private field.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 102)]
[NativeCppClass]
internal struct NativeBlock102
{
    // Fields
    private long data;
}
