// Stand-in for the host's by-level line style (Bentley.DgnPlatformNET.LevelDefinitionLineStyle): a style number of a file.
namespace Bentley.DgnPlatformNET
{
    public class LevelDefinitionLineStyle
    {
        public LevelDefinitionLineStyle(int style, LineStyleParams styleParams, DgnFile definitionFile)
        {
            Style = style;
            this.styleParams = styleParams;
        }

        private readonly LineStyleParams styleParams;

        public LineStyleParams GetStyleParams()
        {
            return styleParams;
        }

        public int Style { get; }
    }
}
