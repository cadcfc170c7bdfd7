// Stand-in for the host's scale list options (Bentley.DgnPlatformNET.ScaleIteratorOptions): the default list.
namespace Bentley.DgnPlatformNET
{
    public class ScaleIteratorOptions
    {
    }
}
