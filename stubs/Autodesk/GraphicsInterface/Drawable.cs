// Stand-in for Autodesk.AutoCAD.GraphicsInterface.Drawable: something the display draws; in the stand-in a
// database object handed to the draw overrules.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class Drawable : Autodesk.AutoCAD.Runtime.RXObject
    {
        /// <summary>The id of the object drawn (null for an object not in a drawing).</summary>
        public abstract ObjectId Id { get; }
    }
}
