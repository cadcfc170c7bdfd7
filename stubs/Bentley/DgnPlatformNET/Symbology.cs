// Stand-in for the host's element symbology (Bentley.DgnPlatformNET.Symbology): colour, weight and line style.
namespace Bentley.DgnPlatformNET
{
    public struct Symbology
    {
        public uint Color;
        public uint Weight;
        public int Style;
    }
}
