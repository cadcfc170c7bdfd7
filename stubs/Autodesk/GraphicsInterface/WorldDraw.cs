// Stand-in for Autodesk.AutoCAD.GraphicsInterface.WorldDraw: the draw context handed to WorldDraw. The stand-in
// keeps the traits (colour) the drawing code sets, so what a draw would look like can be read back.
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class WorldDraw
    {
        public SubEntityTraits SubEntityTraits { get; } = new SubEntityTraits();
        public bool RegenAbort => false;
        public WorldGeometry Geometry { get; }
        public WorldDraw() { Geometry = new WorldGeometry(this); }
        /// <summary>Whether the entity's own graphics were drawn (the overrule called the base draw; stand-in only).</summary>
        public bool EntityDrawn { get; internal set; }
    }
}
