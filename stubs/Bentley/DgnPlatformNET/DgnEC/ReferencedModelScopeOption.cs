// Stand-in for the host's choice of referenced models searched (Bentley.DgnPlatformNET.DgnEC.ReferencedModelScopeOption).
namespace Bentley.DgnPlatformNET.DgnEC
{
    public enum ReferencedModelScopeOption
    {
        None = 0,
        All = 1,
    }
}
