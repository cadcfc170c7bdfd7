// Stand-in for the civil engine's native Bentley::Cif::Dgn objects that 005_BentleyRalmeNoDgn points at: opaque native
// objects; the functions 005 calls are native and declared without bodies.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.Cif.Dgn
{
    public struct AnnotationGroupAliasMatch
    {
    }

    public struct AnnotationGroupFrameMargins
    {
    }

    /// <summary>Converts between the view's units and the engine's (40 native bytes).</summary>
    public unsafe struct UnitsConverter
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern UnitsConverter* Construct(UnitsConverter* buffer, Bentley.DgnPlatform.Viewport* viewport);
    }

    public unsafe struct Session
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern Session* GetInstance();
    }
}
