/*
 * NativeBlock126 holds 126 bytes that only native code can interpret.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 126)]
[NativeCppClass]
internal struct NativeBlock126
{
    // Fields
    private long data;
}
