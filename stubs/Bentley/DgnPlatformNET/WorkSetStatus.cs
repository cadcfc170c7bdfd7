// Stand-in for the host's work set status code (Bentley.DgnPlatformNET.WorkSetStatus).
namespace Bentley.DgnPlatformNET
{
    public enum WorkSetStatus
    {
        Success = 0,
        Error = 1,
    }
}
