// Stand-in for the host's result of deleting a DgnEC instance (Bentley.DgnPlatformNET.DgnEC.DeleteDgnECInstanceStatus),
// for 019's presentation instances (the return type of their abstract deletes; no file names a value).
namespace Bentley.DgnPlatformNET.DgnEC
{
    public enum DeleteDgnECInstanceStatus
    {
    }
}
