// Stand-in for Autodesk.AutoCAD.ApplicationServices.DrawingOpenEventHandler.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public delegate void DrawingOpenEventHandler(object sender, DrawingOpenEventArgs e);
}
