// Stand-in for Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32: an image in the host's pixel layout (cursor badges).
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class ImageBGRA32 : System.IDisposable
    {
        internal ImageBGRA32(int width, int height) { Width = width; Height = height; }
        public int Width { get; }
        public int Height { get; }
        public void Dispose() { }
    }
}
