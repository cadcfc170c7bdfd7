// Stand-in for the host's COM level table of a design file (Bentley.Interop.MicroStationDGN.Levels).
namespace Bentley.Interop.MicroStationDGN
{
    public interface Levels
    {
        /// <summary>The level of this name, or null when the file has none.</summary>
        Level Find(string NameOrCode, Level LevelAfter = null);

        /// <summary>The level of this name; an ArgumentException when the file has none.</summary>
        Level Item(string NameOrCode);
    }
}
