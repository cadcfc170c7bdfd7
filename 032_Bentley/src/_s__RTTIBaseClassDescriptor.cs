/*
 * Declares _s__RTTIBaseClassDescriptor as 36 opaque bytes behind a private int.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 36)]
[NativeCppClass]
internal struct _s__RTTIBaseClassDescriptor
{
    // Fields
    private int data;
}
