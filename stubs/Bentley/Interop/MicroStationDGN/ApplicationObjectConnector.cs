// Stand-in for the host's COM connector interface (Bentley.Interop.MicroStationDGN.ApplicationObjectConnector): the way
// to the running host's COM application.
namespace Bentley.Interop.MicroStationDGN
{
    public interface ApplicationObjectConnector
    {
        Application Application { get; }
    }
}
