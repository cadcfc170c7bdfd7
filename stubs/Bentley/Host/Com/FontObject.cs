// Stand-in for the host's COM font object: a font's name and kind.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class FontObject : Font
    {
        internal FontObject(string name, MsdFontType type)
        {
            Name = name;
            Type = type;
        }

        public string Name { get; }
        public MsdFontType Type { get; }
    }
}
