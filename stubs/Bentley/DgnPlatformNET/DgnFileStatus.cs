// Stand-in for the host's file status code (Bentley.DgnPlatformNET.DgnFileStatus).
namespace Bentley.DgnPlatformNET
{
    public enum DgnFileStatus
    {
        Success = 0,
        Error = 1,
    }
}
