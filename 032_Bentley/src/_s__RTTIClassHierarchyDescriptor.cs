/*
 * _s__RTTIClassHierarchyDescriptor reserves 20 sequential bytes that managed code cannot read.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 20)]
[NativeCppClass]
internal struct _s__RTTIClassHierarchyDescriptor
{
    // Fields
    private int data;
}
