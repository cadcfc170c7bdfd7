// Stand-in for Autodesk.AutoCAD.DatabaseServices.TextAttachmentDirection: how a multileader's text attaches.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum TextAttachmentDirection
    {
        AttachmentHorizontal = 0,
        AttachmentVertical = 1,
    }
}
