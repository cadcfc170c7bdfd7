// Stand-in for the host's per-thread host adoption (Bentley.DgnPlatformNET.DgnPlatformLib.AdoptHost,
// DgnHost.GetNativeHostP), for 005_BentleyRalmeNoDgn's ThreadHostAdopter: the stand-in's one host (its state is
// Bentley.Host.HostRuntime) serves every thread, so adopting changes nothing; a host's native pointer is the handle
// native code knows it by.
namespace Bentley.DgnPlatformNET
{
    public static class DgnPlatformLib
    {
        public static void AdoptHost(DgnHost host)
        {
        }
    }

    public partial class DgnHost
    {
        public static unsafe void* GetNativeHostP(DgnHost host)
        {
            return NativeWrapperHandles.Of(host, true);
        }
    }
}
