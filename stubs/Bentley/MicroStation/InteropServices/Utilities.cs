// Stand-in for the older add-in API's COM bridge (Bentley.MicroStation.InteropServices.Utilities): the same COM
// application object as the newer API's.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.MicroStation.InteropServices
{
    public static class Utilities
    {
        public static Application ComApp
        {
            get { return Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp; }
        }
    }
}
