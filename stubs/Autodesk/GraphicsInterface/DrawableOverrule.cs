// Stand-in for Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule: an overrule of how objects are drawn. The
// stand-in has no display; AutodeskHost.DrawOverrules.Draw runs the registered overrules over an object, as a
// regeneration would.
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class DrawableOverrule : Overrule
    {
        /// <summary>Draws the object; the base draws it as it is.</summary>
        public virtual bool WorldDraw(Drawable drawable, WorldDraw wd)
        {
            wd.EntityDrawn = true;
            return true;
        }
    }
}
