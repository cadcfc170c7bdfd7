// Stand-in for the host's COM level (Bentley.Interop.MicroStationDGN.Level): a level of the stand-in's design file.
namespace Bentley.Interop.MicroStationDGN
{
    public interface Level
    {
        string Name { get; }
    }
}
