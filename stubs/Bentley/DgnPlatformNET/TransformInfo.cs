// Stand-in for the host's element transform (Bentley.DgnPlatformNET.TransformInfo): the transform an element is moved by.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public class TransformInfo
    {
        public TransformInfo(DTransform3d transform)
        {
            Transform = transform;
        }

        internal DTransform3d Transform { get; }
    }
}
