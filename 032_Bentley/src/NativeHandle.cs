/*
 * Opaque 8-byte native type; its static Release passes the given pointer to
 * NativeMethods.ReleaseHandle.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 8)]
[NativeCppClass]
internal struct NativeHandle
{
    // Methods
    [SpecialName]
    public static unsafe void Release(NativeHandle* handle)
    {
        NativeMethods.ReleaseHandle(handle);
    }

    // Fields
    private long data;
}
