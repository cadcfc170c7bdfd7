/*
 * NativeBlock39 occupies 39 bytes; its only field is private.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 39)]
[NativeCppClass]
internal struct NativeBlock39
{
    // Fields
    private long data;
}
