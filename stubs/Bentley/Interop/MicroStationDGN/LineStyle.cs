// Stand-in for the host's COM line style (Bentley.Interop.MicroStationDGN.LineStyle): a style by its name ("0" to "7"
// for the standard styles, "ByLevel" for the level's).
namespace Bentley.Interop.MicroStationDGN
{
    public interface LineStyle
    {
        string Name { get; }
    }
}
