// Stand-in for the host's kinds of EC instance holders (Bentley.DgnPlatformNET.DgnEC.DgnECHostType).
namespace Bentley.DgnPlatformNET.DgnEC
{
    public enum DgnECHostType
    {
        None = 0,
        File = 1,
        Model = 2,
        Element = 4,
        All = 7,
    }
}
