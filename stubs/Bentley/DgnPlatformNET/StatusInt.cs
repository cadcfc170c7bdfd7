// Stand-in for the host's status code (Bentley.DgnPlatformNET.StatusInt).
namespace Bentley.DgnPlatformNET
{
    public enum StatusInt
    {
        Success = 0,
        Error = 1,
    }
}
