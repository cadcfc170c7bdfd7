// Stand-in for Autodesk.AutoCAD.DatabaseServices.TextVerticalMode: a text's vertical justification.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum TextVerticalMode
    {
        TextBase = 0,
        TextBottom = 1,
        TextVerticalMid = 2,
        TextTop = 3
    }
}
