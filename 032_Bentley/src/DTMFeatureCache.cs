/*
 * Fixes DTMFeatureCache at 120 bytes, with contents hidden behind one private field.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 120)]
[NativeCppClass]
internal struct DTMFeatureCache
{
    // Fields
    private long data;
}
