// Stand-in for Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode: a text's horizontal justification.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum TextHorizontalMode
    {
        TextLeft = 0,
        TextCenter = 1,
        TextRight = 2,
        TextAlign = 3,
        TextMid = 4,
        TextFit = 5
    }
}
