/*
 * Opaque 28-byte native block whose first field is a private int.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 28)]
[NativeCppClass]
internal struct NativeCounterBlock28
{
    // Fields
    private int data;
}
