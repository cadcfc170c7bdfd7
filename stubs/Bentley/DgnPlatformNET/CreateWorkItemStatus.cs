// Stand-in for the host's result of creating a work set (Bentley.DgnPlatformNET.CreateWorkItemStatus).
namespace Bentley.DgnPlatformNET
{
    public enum CreateWorkItemStatus
    {
        Success = 0,
        AlreadyExists,
        Error,
    }
}
