// Stand-in for Autodesk.AutoCAD.EditorInput.CursorBadgeUtilities: the small images shown beside the cursor. The
// stand-in has no cursor; it keeps the badge that is on.
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.EditorInput
{
    public class CursorBadgeUtilities
    {
        public static ImageBGRA32 Current { get; private set; }
        public bool HasSupplementalCursorImage() => Current != null;
        public void AddSupplementalCursorImage(ImageBGRA32 image, int priority) => Current = image;
        public void RemoveSupplementalCursorImage(ImageBGRA32 image) { if (Current == image) Current = null; }
    }
}
