// Stand-in for the host's DgnAttachment.GetTransformToParent, for 194_ORDGeotechnicalTools: the stand-in's attachments
// show their model where it lies, so the transform is the identity.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public partial class DgnAttachment
    {
        public StatusInt GetTransformToParent(out DTransform3d transform, bool includeParentClip)
        {
            transform = DTransform3d.Identity;
            return StatusInt.Success;
        }
    }
}
