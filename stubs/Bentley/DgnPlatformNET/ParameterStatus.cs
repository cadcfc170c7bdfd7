// Stand-in for the host's parametric-cell status values (Bentley.DgnPlatformNET.ParameterStatus).
namespace Bentley.DgnPlatformNET
{
    public enum ParameterStatus
    {
        Success = 0,
        Error = 1,
    }
}
