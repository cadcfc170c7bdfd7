// Stand-in for the host's view (Bentley.DgnPlatformNET.Viewport): the one view the stand-in host has.
namespace Bentley.DgnPlatformNET
{
    public partial class Viewport
    {
        internal Viewport() { }
    }
}
