// Stand-in for the host's result of deleting a DgnEC instance (Bentley.DgnPlatformNET.DgnEC.DeleteDgnECInstanceStatus),
// for 019's presentation instances.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public enum DeleteDgnECInstanceStatus
    {
        Success = 0,
        Error = 1,
    }
}
