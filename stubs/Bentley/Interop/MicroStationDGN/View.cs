// Stand-in for the host's COM view (Bentley.Interop.MicroStationDGN.View): a view window by its number.
namespace Bentley.Interop.MicroStationDGN
{
    public interface View
    {
        int Index { get; }
    }
}
