/*
 * NativeBlock61 reserves 61 bytes that only native code can interpret.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 61)]
[NativeCppClass]
internal struct NativeBlock61
{
    // Fields
    private long data;
}
