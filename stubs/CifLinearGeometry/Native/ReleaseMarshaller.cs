// Stand-in for the civil engine's native Bentley::ReleaseMarshaller: the native object that releases reference-counted
// native objects on the engine's thread; its functions are native and declared without bodies.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley
{
    public unsafe struct ReleaseMarshaller
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern ReleaseMarshaller* Create();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern void FreeRef(ReleaseMarshaller* marshaller, IRefCounted* native);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void release(IRefCounted* native);
    }
}
