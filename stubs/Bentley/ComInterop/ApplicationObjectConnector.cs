// Stand-in for the host's COM connector object under the interop's older namespace (MicroStationDGN.ApplicationObjectConnector),
// with its ProgId so that CreateObject/GetObject find it: its Application is the stand-in's COM application
// (Bentley.Interop.MicroStationDGN.Application), working on the one running stand-in host.
using System.Runtime.InteropServices;

namespace MicroStationDGN
{
    [ComVisible(true), ProgId("MicroStationDGN.ApplicationObjectConnector")]
    public class ApplicationObjectConnector
    {
        public Application Application { get; } = new Bentley.Interop.MicroStationDGN.Application();
    }
}
