// Stand-in for the host's element type codes (Bentley.DgnPlatformNET.MSElementType), the design-file type numbers.
namespace Bentley.DgnPlatformNET
{
    public enum MSElementType
    {
        None = 0,
        Line = 3,
        LineString = 4,
        Arc = 16,
    }
}
