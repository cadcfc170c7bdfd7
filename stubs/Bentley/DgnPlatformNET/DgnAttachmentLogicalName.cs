// Stand-in for the host's DgnModelRef.IsDgnAttachment and DgnAttachment.LogicalName (099_BraviLia keys an attached
// element by its attachment's logical name): whether a model reference is an attachment, and the logical name the active
// model attached that file's model under (empty when none of its attachments is it).
using System;
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public static class DgnAttachmentLogicalName
    {
        extension(DgnModelRef modelRef)
        {
            public bool IsDgnAttachment { get { return modelRef.AsDgnAttachment() != null; } }
        }

        extension(DgnAttachment attachment)
        {
            public string LogicalName
            {
                get
                {
                    if (HostRuntime.ActiveModel == null)
                        return string.Empty;
                    AttachmentData data = AttachmentData.Of(HostRuntime.ActiveModel).FirstOrDefault(a =>
                        string.Equals(System.IO.Path.GetFileName(a.Path), System.IO.Path.GetFileName(attachment.AttachFileName), StringComparison.OrdinalIgnoreCase)
                        && (string.IsNullOrEmpty(a.ModelName) || attachment.RefData == null || string.Equals(a.ModelName, attachment.RefData.Name, StringComparison.OrdinalIgnoreCase)));
                    return data == null ? string.Empty : data.LogicalName;
                }
            }
        }
    }
}
