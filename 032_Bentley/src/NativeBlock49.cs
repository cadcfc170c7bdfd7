/*
 * NativeBlock49 fixes 49 opaque bytes behind one private field.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 49)]
[NativeCppClass]
internal struct NativeBlock49
{
    // Fields
    private long data;
}
