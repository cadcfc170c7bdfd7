// Stand-in for Autodesk.AutoCAD.GraphicsInterface.FillType: whether drawn polygons are filled.
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum FillType
    {
        FillAlways = 1,
        FillNever = 2,
    }
}
