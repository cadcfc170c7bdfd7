// Stand-in for the host's print definition name expression of a print set.
namespace Bentley.MstnPlatformNET.Print
{
    public class PrintDefNameExpression
    {
        public PrintDefNameExpression(StandardPrintDefNameExpression standard)
        {
            Standard = standard;
        }

        public StandardPrintDefNameExpression Standard { get; }
    }
}
