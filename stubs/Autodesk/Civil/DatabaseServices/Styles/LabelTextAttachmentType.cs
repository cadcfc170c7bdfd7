// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelTextAttachmentType: the point of a label text at its anchor.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public enum LabelTextAttachmentType
    {
        TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6,
        BottomLeft = 7, BottomCenter = 8, BottomRight = 9,
    }
}
