// Stand-in for the host's standard output file name expressions of a print set.
namespace Bentley.MstnPlatformNET.Print
{
    public enum StandardOutputFileNameExpression
    {
        FileName,
        ModelName
    }
}
