/*
 * Declares DTMCachedFeature as an opaque, sequential 48-byte native value type.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 48)]
[NativeCppClass]
internal struct DTMCachedFeature
{
    // Fields
    private long data;
}
