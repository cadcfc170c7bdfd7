// Stand-in for the host's view rotation (Bentley.DgnPlatformNET.Viewport.GetRotation): the stand-in host's one view looks
// straight down, unrotated, so its rotation is the identity; an extension member so Viewport itself is untouched.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public static class ViewportRotation
    {
        extension(Viewport viewport)
        {
            public DMatrix3d GetRotation()
            {
                return DMatrix3d.Identity;
            }
        }
    }
}
