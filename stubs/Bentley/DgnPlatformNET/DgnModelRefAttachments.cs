// Stand-in for the host's reference attachments of any model reference (Bentley.DgnPlatformNET.DgnModelRef.GetDgnAttachments):
// those of the model it is (DgnAttachmentQueries: a stand-in model records none).
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET
{
    public static class DgnModelRefAttachments
    {
        public static DgnAttachmentCollection GetDgnAttachments(this DgnModelRef modelRef)
        {
            return new DgnAttachmentCollection(modelRef.GetDgnModel().GetDgnAttachments());
        }
    }
}
