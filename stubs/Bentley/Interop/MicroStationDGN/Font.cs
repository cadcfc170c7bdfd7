// Stand-in for the host's COM font (Bentley.Interop.MicroStationDGN.Font): a font the host can draw text in
// (Bentley.Host.Com.FontObject implements it).
namespace Bentley.Interop.MicroStationDGN
{
    public interface Font
    {
        string Name { get; }
        MsdFontType Type { get; }
    }
}
