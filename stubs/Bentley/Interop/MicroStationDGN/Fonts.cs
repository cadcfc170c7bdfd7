// Stand-in for the host's COM font table of a design file (Bentley.Interop.MicroStationDGN.Fonts), reached through
// DesignFile.Fonts (Bentley.Host.Com.FontsObject implements it).
namespace Bentley.Interop.MicroStationDGN
{
    public interface Fonts
    {
        /// <summary>The font of that kind and name, or null when the host has none.</summary>
        Font Find(MsdFontType Type, string Name, object Source = null);

        /// <summary>The TrueType font of that name; an ArgumentException when the host has none.</summary>
        [System.Runtime.CompilerServices.IndexerName("_Default")]
        Font this[object Name] { get; }
    }
}
