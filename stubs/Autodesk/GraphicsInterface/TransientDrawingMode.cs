// Stand-in for Autodesk.AutoCAD.GraphicsInterface.TransientDrawingMode: how a transient drawable is drawn.
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum TransientDrawingMode
    {
        DirectShortTerm = 0,
        Highlight = 1,
        DirectTopmost = 2,
        Main = 3,
        Contrast = 4,
    }
}
