// Stand-in for the host's DGN library selector under the platform namespace (Bentley.MstnPlatformNET.DgnLibSelector), as
// 160 names it: which DGN libraries an iterator walks (the stand-in's iterator walks MS_DGNLIBLIST for each).
namespace Bentley.MstnPlatformNET
{
    public enum DgnLibSelector
    {
        Open,
    }
}
