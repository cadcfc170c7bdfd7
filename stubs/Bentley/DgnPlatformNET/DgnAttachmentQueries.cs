// Stand-in for the host's reference-attachment queries on models (DgnModel.GetDgnAttachments,
// DgnModelRef.AsDgnAttachment), as extension methods so the shared model files stay as they are. A stand-in model has
// no reference attachments (its file format records none), so a model's attachment list is empty.
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET
{
    public static class DgnAttachmentQueries
    {
        /// <summary>The model's reference attachments, in attachment order.</summary>
        public static List<DgnAttachment> GetDgnAttachments(this DgnModel model)
        {
            return new List<DgnAttachment>();
        }

        /// <summary>The model reference as an attachment, or null when it is a model of its own.</summary>
        public static DgnAttachment AsDgnAttachment(this DgnModelRef modelRef)
        {
            return modelRef as DgnAttachment;
        }
    }
}
