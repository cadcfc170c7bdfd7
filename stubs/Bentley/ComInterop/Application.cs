// Stand-in for the host's COM application interface under the interop's older namespace (MicroStationDGN.Application);
// Bentley.Interop.MicroStationDGN.Application implements it, so both names reach the same stand-in object. It is the
// automation interface _Application as well.
namespace MicroStationDGN
{
    public interface Application : _Application
    {
        DesignFile OpenDesignFileForProgram(string DesignFileName, bool ReadOnly);
    }
}
