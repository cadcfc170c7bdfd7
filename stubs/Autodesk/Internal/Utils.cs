// Stand-in for Autodesk.AutoCAD.Internal.Utils: the host's internal helpers the plug-ins call.
using System.Drawing;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.Internal
{
    public static class Utils
    {
        /// <summary>The stand-in draws nothing; there is nothing to flush or focus.</summary>
        public static void FlushGraphics() { }
        public static void SetFocusToDwgView() { }

        public static ImageBGRA32 ConvertBitmapToAcGiImageBGRA32Ex(Bitmap bitmap) => new ImageBGRA32(bitmap.Width, bitmap.Height);
    }
}
