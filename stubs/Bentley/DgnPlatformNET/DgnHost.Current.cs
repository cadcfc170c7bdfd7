// Stand-in for the host's access to its session object (Bentley.DgnPlatformNET.DgnHost.GetDgnHost), for the civil
// geometry model (009_BentleyRalmeNoGeometryModel), whose parallel clipping hands it to each worker thread: the
// stand-in has one host (its state is Bentley.Host.HostRuntime), the same object every time.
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
