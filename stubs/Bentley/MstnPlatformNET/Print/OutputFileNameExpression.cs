// Stand-in for the host's output file name expression of a print set.
namespace Bentley.MstnPlatformNET.Print
{
    public class OutputFileNameExpression
    {
        public OutputFileNameExpression(StandardOutputFileNameExpression standard)
        {
            Standard = standard;
        }

        public StandardOutputFileNameExpression Standard { get; }
    }
}
