// Stand-in for the host's global selection helper (Bentley.DgnPlatformNET.ECPresentationNET.GlobalSelectionHelper), for
// 019's navigator roots: the event hub the global selection is kept under.
namespace Bentley.DgnPlatformNET.ECPresentationNET
{
    public static class GlobalSelectionHelper
    {
        public static object EventHub { get; } = new object();
    }
}
