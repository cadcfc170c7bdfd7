// Stand-in for the host's COM application coclass (Bentley.Interop.MicroStationDGN.ApplicationClass): created with new,
// it is the running stand-in host's application object.
namespace Bentley.Interop.MicroStationDGN
{
    public class ApplicationClass : Application
    {
    }
}
