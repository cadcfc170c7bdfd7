// Stand-in for the civil engine's native Bentley::Cif::GeometryModel::SDK::ConsensusItemCache: the engine's cache of
// wrapped items; its functions are native and declared without bodies.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.Cif.GeometryModel.SDK
{
    public unsafe struct ConsensusItemCache
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern ConsensusItemCache* GetInstance();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern void StopClearingCache(ConsensusItemCache* cache, bool stop);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern void SetCaching(ConsensusItemCache* cache, bool caching);
    }
}
