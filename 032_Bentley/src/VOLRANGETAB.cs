/*
 * VOLRANGETAB is a 32-byte opaque native block whose first field is a double.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 32)]
[NativeCppClass]
internal struct VOLRANGETAB
{
    // Fields
    private double data;
}
