// Stand-in for Autodesk.AutoCAD.GraphicsSystem.RendererType: the renderer a graphics device uses.
namespace Autodesk.AutoCAD.GraphicsSystem
{
    public enum RendererType
    {
        Default = 0,
        KFullRender = 1,
        KGsRenderer = 2,
    }
}
