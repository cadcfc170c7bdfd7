// Stand-in for the host's COM text element interface (Bentley.Interop.MicroStationDGN.TextElement).
namespace Bentley.Interop.MicroStationDGN
{
    public interface TextElement : _Element
    {
        string Text { get; set; }
    }
}
