/*
 * Declares a 12-byte opaque native record whose first field is an int.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 12)]
[NativeCppClass]
internal struct NativeRecord12
{
    // Fields
    private int data;
}
