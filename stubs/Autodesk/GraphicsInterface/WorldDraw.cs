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
    }
}
