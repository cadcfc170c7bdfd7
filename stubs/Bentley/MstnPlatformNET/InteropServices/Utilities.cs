// Stand-in for the host's COM bridge (Bentley.MstnPlatformNET.InteropServices.Utilities): the COM application object.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.MstnPlatformNET.InteropServices
{
    public static class Utilities
    {
        public static Application ComApp { get; } = new Application();
    }
}
