// Stand-in for the host's library kinds (Bentley.DgnPlatformNET.DgnLibSelector) the parts iterate.
namespace Bentley.DgnPlatformNET
{
    public enum DgnLibSelector
    {
        TextStyles,
        DimStyles,
    }
}
