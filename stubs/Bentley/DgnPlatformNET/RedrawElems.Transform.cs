// Stand-in for the host's RedrawElems.Transform (216_Signals moves its label preview by it): the transform the elements
// are drawn through; the stand-in draws nothing, so it is only kept.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public partial class RedrawElems
    {
        public DTransform3d Transform { get; set; } = DTransform3d.Identity;
    }
}
