// Stand-in for the host's standard print definition name expressions of a print set.
namespace Bentley.MstnPlatformNET.Print
{
    public enum StandardPrintDefNameExpression
    {
        FileName,
        ModelName
    }
}
