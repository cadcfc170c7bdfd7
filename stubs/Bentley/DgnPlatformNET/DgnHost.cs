// Stand-in for the host's session object that engine code is handed (Bentley.DgnPlatformNET.DgnHost); the stand-in's
// state lives in Bentley.Host.HostRuntime, so it holds nothing. The stand-in has one host, the same object every time
// (GetDgnHost: the civil geometry model 009 hands it to each worker thread of its parallel clipping).
namespace Bentley.DgnPlatformNET
{
    public partial class DgnHost
    {
        private static readonly DgnHost s_host = new DgnHost();

        /// <summary>The host of the session.</summary>
        public static DgnHost GetDgnHost()
        {
            return s_host;
        }
    }
}
