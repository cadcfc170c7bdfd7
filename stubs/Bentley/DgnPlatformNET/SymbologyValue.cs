// Stand-in for the host's symbology values (Bentley.DgnPlatformNET.SymbologyValue): color and weight "by level".
namespace Bentley.DgnPlatformNET
{
    public static class SymbologyValue
    {
        public const uint ColorByLevel = 0xFFFFFFFF;
        public const uint WeightByLevel = 0xFFFFFFFF;
        public const uint StyleByLevel = 0x7FFFFFFF;
    }
}
