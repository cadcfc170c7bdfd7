// Stand-in for the host's drawing-aid context flags (Bentley.DgnPlatformNET.AccuDrawFlags): the ones the parts set.
namespace Bentley.DgnPlatformNET
{
    [System.Flags]
    public enum AccuDrawFlags
    {
        SHOW_VEC = 1 << 5,
    }
}
