// Stand-in for the host's by-level colour (Bentley.DgnPlatformNET.LevelDefinitionColor): a colour index of a file.
namespace Bentley.DgnPlatformNET
{
    public class LevelDefinitionColor
    {
        public LevelDefinitionColor(uint color, DgnFile definitionFile)
        {
            Color = color;
        }

        public uint Color { get; }
    }
}
