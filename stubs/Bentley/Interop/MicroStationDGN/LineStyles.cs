// Stand-in for the host's COM line style table of a design file (Bentley.Interop.MicroStationDGN.LineStyles).
namespace Bentley.Interop.MicroStationDGN
{
    public interface LineStyles
    {
        /// <summary>The style of this name: the standard styles "0" to "7"; null for any other name.</summary>
        LineStyle Find(string Name);

        /// <summary>The line style of this name (the standard styles "0" to "7").</summary>
        LineStyle this[string Name] { get; }
    }
}
