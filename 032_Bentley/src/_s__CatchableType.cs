/*
 * _s__CatchableType is a 36-byte opaque native block with no members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 36)]
[NativeCppClass]
internal struct _s__CatchableType
{
    // Fields
    private int data;
}
