// Stand-in for the host's collection of a model reference's attachments (Bentley.DgnPlatformNET.DgnAttachmentCollection
// and its interface IDgnAttachmentCollection, which 009_BentleyRalmeNoGeometryModel walks): the attachments in order.
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET
{
    public interface IDgnAttachmentCollection : IEnumerable<DgnAttachment>
    {
    }

    public class DgnAttachmentCollection : List<DgnAttachment>, IDgnAttachmentCollection
    {
        public DgnAttachmentCollection(IEnumerable<DgnAttachment> attachments) : base(attachments)
        {
        }
    }
}
