// Stand-in for the host's COM connector class (Bentley.Interop.MicroStationDGN.ApplicationObjectConnectorClass): its
// Application is the stand-in's COM application, working on the one running stand-in host.
namespace Bentley.Interop.MicroStationDGN
{
    public class ApplicationObjectConnectorClass : ApplicationObjectConnector
    {
        public Application Application { get; } = new Application();
    }
}
