/*
 * Declares EHExceptionRecord as a 64-byte native type with no visible fields.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 64)]
[NativeCppClass]
internal struct EHExceptionRecord
{
    // Fields
    private long data;
}
