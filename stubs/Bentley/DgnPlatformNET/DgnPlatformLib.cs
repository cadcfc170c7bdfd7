// Stand-in for the host's per-thread host adoption (Bentley.DgnPlatformNET.DgnPlatformLib.AdoptHost,
// DgnHost.GetNativeHostP), for 005_BentleyRalmeNoDgn's ThreadHostAdopter: a thread's adopted host is kept per thread;
// a host's native pointer is the handle native code knows it by.
using System;

namespace Bentley.DgnPlatformNET
{
    public static class DgnPlatformLib
    {
        [ThreadStatic]
        private static DgnHost adopted;

        /// <summary>The host this thread adopted (null: none).</summary>
        public static DgnHost AdoptedHost
        {
            get { return adopted; }
        }

        public static void AdoptHost(DgnHost host)
        {
            adopted = host;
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
