// Stand-in for the host's COM level table of a design file (Bentley.Interop.MicroStationDGN.Levels): its levels in order.
namespace Bentley.Interop.MicroStationDGN
{
    public interface Levels : System.Collections.IEnumerable
    {
        /// <summary>The level of this name, or null when the file has none.</summary>
        Level Find(string NameOrCode, Level LevelAfter = null);

        /// <summary>The level of this name or number (the COM argument is a variant), or null when the file has none.</summary>
        Level Find(object NameOrCode, Level LevelAfter = null);

        /// <summary>The level of this name; an ArgumentException when the file has none.</summary>
        Level Item(string NameOrCode);

        /// <summary>The level of this name, as Item.</summary>
        [System.Runtime.CompilerServices.IndexerName("_Default")]
        Level this[object NameOrCode] { get; }

        int Count { get; }

        /// <summary>The level of this number, or null when the file has none.</summary>
        Level FindByNumber(int LevelNumber);

        /// <summary>Writes the level table to the file (the stand-in keeps levels as they change: nothing to write).</summary>
        void Rewrite();
    }
}
