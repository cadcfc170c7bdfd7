// Stand-in for the host's model operation results (Bentley.DgnPlatformNET.DgnModelStatus).
namespace Bentley.DgnPlatformNET
{
    public enum DgnModelStatus
    {
        Success,
        DuplicateModelName,
        BadRequest,
    }
}
