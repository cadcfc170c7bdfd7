// Stand-in for the host's COM enumeration under the interop's older namespace (MicroStationDGN.MsdV7Action): what to do
// when a V7 file is opened.
namespace MicroStationDGN
{
    public enum MsdV7Action
    {
        msdV7ActionAskUser = 0,
    }
}
