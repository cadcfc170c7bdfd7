// Stand-in for the host's COM text style collection of a design file (Bentley.Interop.MicroStationDGN.TextStyles).
namespace Bentley.Interop.MicroStationDGN
{
    public interface TextStyles
    {
        /// <summary>The named style; an ArgumentException when the file has none of that name.</summary>
        TextStyle Item(string Name);

        /// <summary>The named style, or null.</summary>
        TextStyle Find(string Name);

        /// <summary>The named style, as Item.</summary>
        [System.Runtime.CompilerServices.IndexerName("_Default")]
        TextStyle this[object Name] { get; }
    }
}
