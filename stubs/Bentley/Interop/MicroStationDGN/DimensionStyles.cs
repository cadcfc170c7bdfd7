// Stand-in for the host's COM dimension style collection of a design file
// (Bentley.Interop.MicroStationDGN.DimensionStyles).
namespace Bentley.Interop.MicroStationDGN
{
    internal interface DimensionStyles
    {
        /// <summary>The named style; an ArgumentException when the file has none of that name.</summary>
        DimensionStyle Item(string Name);
        DimensionStyle Find(string Name);
    }
}
