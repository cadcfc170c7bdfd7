// Stand-in for the host's TransformInfo.GetTransform (099_BraviLia reads the transform a copy is moved by): the
// transform the info was made with.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public static class TransformInfoGetTransform
    {
        extension(TransformInfo info)
        {
            public DTransform3d GetTransform() { return info.Transform; }
        }
    }
}
