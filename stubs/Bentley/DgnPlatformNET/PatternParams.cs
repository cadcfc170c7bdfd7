// Stand-in for the host's area pattern parameters (Bentley.DgnPlatformNET.PatternParams): the pattern cell and scale.
namespace Bentley.DgnPlatformNET
{
    public class PatternParams
    {
        public string CellName { get; set; }
        public double Scale { get; set; } = 1;
    }
}
