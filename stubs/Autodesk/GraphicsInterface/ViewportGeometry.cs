// Stand-in for Autodesk.AutoCAD.GraphicsInterface.ViewportGeometry: what a transient draw puts in the viewport;
// the stand-in keeps the drawables drawn (stand-in only: Drawn), copies of the entities as they were when drawn.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class ViewportGeometry
    {
        public List<Drawable> Drawn { get; } = new List<Drawable>();

        public bool Draw(Drawable value)
        {
            Drawn.Add(value is Autodesk.AutoCAD.DatabaseServices.Entity e ? (Drawable)e.Clone() : value);
            return true;
        }
    }
}
