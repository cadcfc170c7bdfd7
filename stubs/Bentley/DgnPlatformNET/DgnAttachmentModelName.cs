// Stand-in for the host's DgnAttachment.AttachModelName (009_BentleyRalmeNoGeometryModel matches a reference model to
// its attachment by file and model name): the name of the attached model, empty when the attachment reaches none.
namespace Bentley.DgnPlatformNET
{
    public static class DgnAttachmentModelName
    {
        extension(DgnAttachment attachment)
        {
            public string AttachModelName
            {
                get { return attachment.RefData == null ? string.Empty : attachment.RefData.Name; }
            }
        }
    }
}
