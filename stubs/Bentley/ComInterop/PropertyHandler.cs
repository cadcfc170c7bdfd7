// Stand-in for the host's COM property handler interface under the interop's older namespace
// (MicroStationDGN.PropertyHandler); Bentley.Interop.MicroStationDGN.PropertyHandler implements it.
namespace MicroStationDGN
{
    public interface PropertyHandler
    {
        bool SelectByAccessString(string AccessString);
        void setValue(object Value);
    }
}
