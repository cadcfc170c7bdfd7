// Stand-in for Autodesk.Civil.DatabaseServices.Styles.AnchorPointType: the point of a component another is anchored to.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public enum AnchorPointType
    {
        Start = 0, Middle = 1, End = 2, TopLeft = 3, TopCenter = 4, TopRight = 5, MiddleLeft = 6, MiddleCenter = 7,
        MiddleRight = 8, BottomLeft = 9, BottomCenter = 10, BottomRight = 11,
    }
}
