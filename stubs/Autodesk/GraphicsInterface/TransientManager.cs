// Stand-in for Autodesk.AutoCAD.GraphicsInterface.TransientManager: the host's temporary graphics drawn over the
// drawing (never saved with it). The stand-in has no display: it keeps the drawables shown and their modes.
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class TransientManager
    {
        public static TransientManager CurrentTransientManager { get; } = new TransientManager();

        private readonly Dictionary<Drawable, TransientDrawingMode> transients = new Dictionary<Drawable, TransientDrawingMode>();

        /// <summary>The drawables shown now.</summary>
        public IEnumerable<Drawable> Transients => transients.Keys;

        public bool AddTransient(Drawable drawable, TransientDrawingMode mode, int subDrawingMode, IntegerCollection viewportNumbers)
        {
            if (drawable == null || transients.ContainsKey(drawable)) return false;
            transients[drawable] = mode;
            return true;
        }

        public bool EraseTransient(Drawable drawable, IntegerCollection viewportNumbers) => drawable != null && transients.Remove(drawable);

        public void UpdateTransient(Drawable drawable, IntegerCollection viewportNumbers) { }
    }
}
